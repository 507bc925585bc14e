Imports System.Data.SqlClient
Imports System.ComponentModel

''' <summary>
''' Base form class for settings dialogs
''' </summary>
''' <remarks></remarks>
Partial Friend Class ApplicationSettingsDialog

    Private mSettings As ApplicationSettingsBase
    Private Const DatabaseUpdatedMessage As String = "Database succesfully updated."

    ''' <summary>
    ''' Triggered for custom validation in subclasses
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ValidateSettings As CancelEventHandler

    ''' <summary>
    ''' Initializes the settings dialog with the specified settings instance
    ''' </summary>
    ''' <param name="settings">The setting object which holds the properties</param>
    ''' <remarks>The form only displays the properties of the settings object and their metadata(descriptors).Thus, no data is assigned to any control on the form</remarks>
    Public Sub New(ByVal settings As ApplicationSettingsBase)
        MyBase.New()
        ' Este método es requerido por el Diseñador de Windows Forms.
        InitializeComponent()
        ' The grid edits this instance directly, so changes stay on it even after Cancel. Saving
        ' is left to the caller.
        Me.mSettings = settings
        Me.gridSettings.SelectedObject = Me.mSettings
        ' Without a control box the form closes only through Save, Cancel or Esc.
        Me.ControlBox = False
    End Sub

    Protected Sub OnValidateSettings(ByVal e As CancelEventArgs)
        RaiseEvent ValidateSettings(Me, e)
    End Sub

    ''' <summary>
    ''' Whenever the save button is clicked, do the necessary validations
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub buttonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSave.Click

        Dim validateArgs As New CancelEventArgs
        Try
            OnValidateSettings(validateArgs)
            ' buttonSave has DialogResult OK, so the form closes after the click unless this
            ' resets it to None.
            If validateArgs.Cancel Then
                MsgBox("Invalid settings.", MsgBoxStyle.Critical, Me.Text)
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        Catch ex As Exception
            MsgBox("Invalid settings - " & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Me.DialogResult = Windows.Forms.DialogResult.None
        End Try

    End Sub

    Private Sub buttonDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonDefaults.Click
        mSettings.Reset()
        gridSettings.Refresh()
    End Sub

    Private Sub buttonUpdateCreateDatabase_Click(sender As Object, e As EventArgs) Handles buttonUpdateCreateDatabase.Click
        Dim createUser As String = "IF NOT EXISTS(SELECT name FROM master.dbo.syslogins WHERE name = 'NT AUTHORITY\NETWORK SERVICE')
BEGIN
CREATE LOGIN [NT AUTHORITY\NETWORK SERVICE] FROM WINDOWS WITH DEFAULT_DATABASE=[Master], DEFAULT_LANGUAGE=[us_english]
End"
        Dim script As String = My.Resources.FilesToaster

        ' The CType is outside the Try, so an object that is not ApplicationSettings throws out of
        ' the handler.
        Dim connString As String = CType(gridSettings.SelectedObject, ApplicationSettings).ConnectionString
        Dim connection As New SqlConnection(connString)
        connection.InitializeLifetimeService()
        Me.Cursor = Cursors.WaitCursor
        Try
            connection.Open()
            Dim userCommand As New SqlCommand(createUser, connection)
            Dim command As New SqlCommand(script, connection)
            command.CommandTimeout = 0
            script = My.Resources.RecordsManagerProcedures
            Dim procsCommand As New SqlCommand(script, connection)
            script = My.Resources.Indexes
            ' The date conversions are generated now, before any script runs, so they reflect the
            ' tables as they are before the update.
            script += ConvertDates(connection)
            Dim indexesCommand As New SqlCommand(script, connection)
            ' Steps run in this order: service login, base script, procedures, then indexes with
            ' date conversions. An error stops later steps, and earlier steps stay applied. A
            ' timeout of 0 means no limit.
            userCommand.ExecuteScalar()
            command.ExecuteScalar()

            procsCommand.CommandTimeout = 0
            procsCommand.ExecuteScalar()

            indexesCommand.CommandTimeout = 0
            indexesCommand.ExecuteScalar()
            MessageBox.Show(DatabaseUpdatedMessage)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            connection.Close()
            Me.Cursor = Cursors.Default
            connection.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds one UPDATE per project index whose type has BaseIndexTypeId 6, e.g. dsIndex 3 and
    ''' project 12 give "update tblindexvalues set index3 = convert(date, Index3) ... Where
    ''' oIDProject =12 and isdate( Index3) = 1". Lines are separated by newlines, and the result is
    ''' empty when nothing matches.
    ''' </summary>
    Private Function ConvertDates(ByVal connection As SqlConnection) As String
        ' An empty database has no project index tables yet, and so nothing to convert.
        Dim query As String = "IF OBJECT_ID('tblProjectIndex') IS NOT NULL AND OBJECT_ID('tblIndexType') IS NOT NULL
SELECT        CONCAT('update tblindexvalues set index', tblProjectIndex.dsIndex, ' =  convert(date, Index', tblProjectIndex.dsIndex, ') from tblIndexValues Where oIDProject =', tblProjectIndex.oIDProject, ' and isdate( Index', 
                         tblProjectIndex.dsIndex, ') = 1')   AS Expr1
FROM            tblProjectIndex INNER JOIN
                         tblIndexType ON tblProjectIndex.dsTypeId = tblIndexType.oID
						 where tblindextype.BaseIndexTypeId = 6
 "
        Dim command As New SqlCommand(query, connection)

        Dim output As String = ""
        Dim reader As SqlDataReader = command.ExecuteReader()

        While (reader.Read())
            output += reader(0).ToString + vbNewLine
        End While

        ' The same connection runs further commands afterwards, which needs the reader closed.
        reader.Close()
        Return output

    End Function

    Private Sub buttonViewScript_Click(sender As Object, e As EventArgs) Handles buttonViewScript.Click
        Dim script As String = My.Resources.FilesToaster
        ' FilesToaster and the procedures are joined with no separator. The generated date
        ' conversions are not shown.
        script += My.Resources.RecordsManagerProcedures & vbNewLine & My.Resources.Indexes
        Dim scriptForm As New Form
        Dim scriptTextBox As New RichTextBox
        scriptTextBox.Text = script
        scriptForm.Controls.Add(scriptTextBox)
        scriptTextBox.Dock = DockStyle.Fill
        scriptForm.ShowDialog()
        scriptForm.Dispose()

    End Sub
End Class
