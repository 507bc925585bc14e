Imports System
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports System.Diagnostics

''' <summary>
''' Settings base class
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ApplicationSettingsBase

    ''' <summary>
    ''' When this is Nothing or empty, the executable path plus ".config" is used.
    ''' </summary>
    Private mSettingsFilePath As String

    'the default constructor sets the default values
    Public Sub New()
        Reset()
    End Sub

    'if an XML settings file is supplied, then
    'its path is used for loading and saving
    Public Sub New(ByVal settingsFilePath As String)
        ' Me.New runs Reset before the path is stored, so Reset overrides cannot rely on the
        ' settings file path.
        Me.New()
        Me.mSettingsFilePath = settingsFilePath
    End Sub

    ''' <summary>
    ''' This is called from the base constructor, so overrides run before a derived class's field
    ''' initializers and constructor body.
    ''' </summary>
    Public Overridable Sub Reset()
        'Clear the current values if any
        'defaults are to be set in inherited classes
    End Sub

    'Load values from the settings file
    Public Overridable Sub Load()

        Dim filePath As String = GetSettingsFilePath()
        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.PreserveWhitespace = True

        ' This throws if the file is missing. SafeLoad checks for the file first.
        xmlDoc.Load(filePath)

        Dim settingsType As Type = Me.GetType()

        ' Only an appSettings element directly under the root is read. Without one, every property
        ' keeps its current value.
        Dim appNode As XmlElement = xmlDoc.DocumentElement("appSettings")
        If Not appNode Is Nothing Then
            For Each at As XmlElement In appNode.GetElementsByTagName("add")

                'loop through the properties and copy all the matching nodes from the xml file
                Dim p As PropertyInfo = Nothing
                ' Every public property is checked against every add element, so a key that
                ' appears twice is applied twice and the last one wins.
                For Each p In settingsType.GetProperties()

                    Dim keyAttributeName As String = Nothing
                    ' The attribute name takes precedence over the property name, e.g.
                    ' <ApplicationSettingsKey("ConnStr")> on ConnectionString is read and written
                    ' as key "ConnStr".
                    Dim attributes() As Object = p.GetCustomAttributes(GetType(ApplicationSettingsKeyAttribute), True)
                    If Not attributes Is Nothing AndAlso attributes.Length > 0 Then
                        keyAttributeName = DirectCast(attributes(0), ApplicationSettingsKeyAttribute).KeyName
                    Else
                        keyAttributeName = p.Name
                    End If

                    ' An add element without a value attribute is skipped.
                    If at.HasAttribute("key") AndAlso at.Attributes("key").Value = keyAttributeName AndAlso at.HasAttribute("value") Then
                        SetProperty(p, Me, at.Attributes("value").Value)
                    End If
                Next

            Next
        End If

    End Sub

    'save values to the settings file
    Public Overridable Sub Save()

        Dim filePath As String = GetSettingsFilePath()
        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.PreserveWhitespace = True

        ' Loading the existing file keeps other sections and unrelated keys when the file is
        ' rewritten.
        If File.Exists(filePath) Then
            'the settings file is existing, so load it
            xmlDoc.Load(filePath)
        Else
            'the settings file is missing or no filename was specified -
            'create a new one from scratch
            xmlDoc.LoadXml("<configuration />")
        End If

        'Retrieve the type of the actual instance (might be overriden)
        Dim settingsType As Type = Me.GetType()

        'Retrieve or create the appSettings node
        Dim appNode As XmlElement = xmlDoc.DocumentElement("appSettings")
        If appNode Is Nothing Then
            appNode = xmlDoc.CreateElement("appSettings")
            xmlDoc.DocumentElement.AppendChild(appNode)
        End If

        'add key and value to the appSettings node

        'loop through the properties and copy all the values to the xml file
        Dim p As PropertyInfo = Nothing
        For Each p In settingsType.GetProperties()

            'Determine the key name (use custom attribute, if present)
            Dim keyAttributeName As String = Nothing
            Dim attributes() As Object = p.GetCustomAttributes(GetType(ApplicationSettingsKeyAttribute), True)
            If Not attributes Is Nothing AndAlso attributes.Length > 0 Then
                keyAttributeName = DirectCast(attributes(0), ApplicationSettingsKeyAttribute).KeyName
            Else
                keyAttributeName = p.Name
            End If

            'Look for the node with the corresponding key name (if present)
            'and update the value accordingly (or empty it, in case of null value)
            Dim isAdded As Boolean = False
            ' Only the first add element with this key is updated. Later duplicates keep their old
            ' values.
            For Each at As XmlElement In appNode.GetElementsByTagName("add")
                If at.HasAttribute("key") AndAlso at.Attributes("key").Value = keyAttributeName Then
                    ' Nothing is written as an empty string, so a reload sets a string property to
                    ' "" rather than Nothing.
                    If Not GetProperty(p, Me) Is Nothing Then
                        at.SetAttribute("value", GetProperty(p, Me))
                    Else
                        at.SetAttribute("value", String.Empty)
                    End If
                    isAdded = True
                    Exit For
                End If
            Next

            'If no matching key node was found, create it and use it
            'to store the current value
            If Not isAdded Then

                ' A new key is appended at the end of appSettings.
                Dim addNode As XmlElement = xmlDoc.CreateElement("add")
                appNode.AppendChild(addNode)

                Dim keyAttribute As XmlAttribute = xmlDoc.CreateAttribute("key")
                addNode.Attributes.Append(keyAttribute)
                addNode.SetAttribute("key", keyAttributeName)

                Dim valueAttribute As XmlAttribute = xmlDoc.CreateAttribute("value")
                addNode.Attributes.Append(valueAttribute)
                addNode.SetAttribute("value", GetProperty(p, Me))

            End If

        Next

        ' PreserveWhitespace keeps the file's original formatting in the rewritten document.
        xmlDoc.Save(filePath)

    End Sub

    Public Function Exist() As Boolean
        Dim filePath As String = GetSettingsFilePath()
        Return File.Exists(filePath)
    End Function


    ''' <summary>
    ''' A missing file gives defaults without an exception. Errors inside an existing file still
    ''' throw from Load.
    ''' </summary>
    Public Sub SafeLoad()
        If Exist() Then
            Load()
        Else
            Reset()
        End If
    End Sub

    ''' <summary>
    ''' Non-string values pass through a TypeConverter using the invariant culture, so the file
    ''' reads the same under any regional settings, e.g. Decimal 1.5 becomes "1.5".
    ''' </summary>
    Private Function GetProperty(ByVal prop As PropertyInfo, ByVal target As Object) As String
        'if the property is based on a string just get it as it may be null,
        'as you cannot convert a null string to a string
        If prop.PropertyType Is GetType(String) Then
            Return CType(prop.GetValue(target, Nothing), String)
        End If

        Dim conv As TypeConverter = TypeDescriptor.GetConverter(prop.PropertyType)
        If conv.CanConvertTo(GetType(String)) Then
            Return conv.ConvertToInvariantString(prop.GetValue(target, Nothing))
        Else
            Throw New ApplicationSettingsException("Unable to convert the property " & prop.Name & " (" & prop.PropertyType.Name & ") to string.")
        End If
    End Function

    'Set the properties of the class
    Private Sub SetProperty(ByVal prop As PropertyInfo, ByVal target As Object, ByVal value As String)

        'if the property is based on a string just set it
        If prop.PropertyType Is GetType(String) Then
            prop.SetValue(target, value, Nothing)
            Return
        End If

        Dim conv As TypeConverter = TypeDescriptor.GetConverter(prop.PropertyType)
        If conv.CanConvertFrom(GetType(String)) Then
            ' ConvertFrom throws on text it cannot parse, and that exception leaves Load. A type
            ' with no converter only shows a message, and loading continues.
            prop.SetValue(target, conv.ConvertFromInvariantString(value), Nothing)
        Else
            MsgBox("Unable to convert '" & value & "' to property " & prop.Name & " (" & prop.PropertyType.Name & ").")
        End If
    End Sub

    'Retrieve the path to the settings file
    Private Function GetSettingsFilePath() As String
        If Not String.IsNullOrEmpty(Me.mSettingsFilePath) Then
            'use the specified path, if any
            Return mSettingsFilePath
        End If

        'if no alternative settings file is specified, the same of the
        'current process plus an ".config" extension is used
        Return Process.GetCurrentProcess().MainModule.FileName & ".config"

    End Function

End Class
