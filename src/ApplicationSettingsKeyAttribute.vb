Imports System

''' <summary>
''' Custom property attribute for user settings
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Property)> _
Public Class ApplicationSettingsKeyAttribute
    Inherits System.Attribute

    Private mKeyName As String

    ''' <summary>
    ''' Sets the XML key for a property. Without the attribute, Load and Save both use the property
    ''' name.
    ''' </summary>
    Public Sub New(ByVal keyName As String)
        Me.mKeyName = keyName
    End Sub

    Public ReadOnly Property KeyName() As String
        Get
            Return mKeyName
        End Get
    End Property

End Class
