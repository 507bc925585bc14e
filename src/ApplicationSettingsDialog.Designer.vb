Partial Friend Class ApplicationSettingsDialog
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el siguiente Sub de procedimiento es necesario para el Diseñador de Windows Forms
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Configure.ApplicationSettingsDialog))
        Me.buttonSave = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.gridSettings = New System.Windows.Forms.PropertyGrid()
        Me.buttonDefaults = New System.Windows.Forms.Button()
        Me.buttonUpdateCreateDatabase = New System.Windows.Forms.Button()
        Me.buttonViewScript = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonSave
        '
        Me.buttonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonSave.Location = New System.Drawing.Point(390, 661)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(72, 23)
        Me.buttonSave.TabIndex = 0
        Me.buttonSave.Text = "Save"
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(470, 661)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(72, 23)
        Me.buttonCancel.TabIndex = 1
        Me.buttonCancel.Text = "Cancel"
        '
        'gridSettings
        '
        Me.gridSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSettings.CategoryForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.gridSettings.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.gridSettings.Location = New System.Drawing.Point(8, 8)
        Me.gridSettings.Name = "gridSettings"
        Me.gridSettings.Size = New System.Drawing.Size(534, 607)
        Me.gridSettings.TabIndex = 2
        Me.gridSettings.ToolbarVisible = False
        '
        'buttonDefaults
        '
        Me.buttonDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonDefaults.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDefaults.Location = New System.Drawing.Point(310, 661)
        Me.buttonDefaults.Name = "buttonDefaults"
        Me.buttonDefaults.Size = New System.Drawing.Size(75, 23)
        Me.buttonDefaults.TabIndex = 3
        Me.buttonDefaults.Text = "Defaults"
        '
        'buttonUpdateCreateDatabase
        '
        Me.buttonUpdateCreateDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonUpdateCreateDatabase.Location = New System.Drawing.Point(398, 621)
        Me.buttonUpdateCreateDatabase.Name = "buttonUpdateCreateDatabase"
        Me.buttonUpdateCreateDatabase.Size = New System.Drawing.Size(144, 35)
        Me.buttonUpdateCreateDatabase.TabIndex = 4
        Me.buttonUpdateCreateDatabase.Text = "Update/Create Database"
        Me.buttonUpdateCreateDatabase.UseVisualStyleBackColor = True
        '
        'buttonViewScript
        '
        Me.buttonViewScript.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonViewScript.Location = New System.Drawing.Point(8, 619)
        Me.buttonViewScript.Name = "buttonViewScript"
        Me.buttonViewScript.Size = New System.Drawing.Size(161, 34)
        Me.buttonViewScript.TabIndex = 5
        Me.buttonViewScript.Text = "View Update/Create Script"
        Me.buttonViewScript.UseVisualStyleBackColor = True
        '
        'ApplicationSettingsDialog
        '
        Me.AcceptButton = Me.buttonSave
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(549, 693)
        Me.Controls.Add(Me.buttonViewScript)
        Me.Controls.Add(Me.buttonUpdateCreateDatabase)
        Me.Controls.Add(Me.buttonDefaults)
        Me.Controls.Add(Me.gridSettings)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(176, 216)
        Me.Name = "ApplicationSettingsDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Web Service Configuration"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents buttonSave As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents buttonUpdateCreateDatabase As System.Windows.Forms.Button
    Friend WithEvents buttonViewScript As System.Windows.Forms.Button
    Friend WithEvents buttonDefaults As System.Windows.Forms.Button
End Class
