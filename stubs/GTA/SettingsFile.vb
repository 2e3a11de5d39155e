' Stand-in for the game's script hook: a script's ini settings file (root namespace GTA). The
' reading and writing is done by the ini-parser-netstandard package.
Public Class SettingsFile

    ReadOnly path As String
    Dim data As New IniData()

    Private Sub New(path As String)
        Me.path = path
    End Sub

    Public Shared Function Open(path As String) As SettingsFile
        Return New SettingsFile(path)
    End Function

    ' An absent file leaves the settings empty.
    Public Sub Load()
        If File.Exists(path) Then data = New FileIniDataParser().ReadFile(path)
    End Sub

    Public Sub Save()
        data.Configuration.AssigmentSpacer = ""
        Call New FileIniDataParser().WriteFile(path, data, New Text.UTF8Encoding(False))
    End Sub

    Public Sub SetValue(name As String, category As String, value As Object)
        data.Sections.AddSection(category)
        data(category)(name) = value.ToString()
    End Sub

    Private Function GetValue(name As String, category As String) As String
        Return data(category)?(name)
    End Function

    Public Function GetValueKey(name As String, category As String, defaultValue As Keys) As Keys
        Dim value = GetValue(name, category)
        Return If(value Is Nothing, defaultValue, [Enum].Parse(GetType(Keys), value, True))
    End Function

    Public Function GetValueBool(name As String, category As String, defaultValue As Boolean) As Boolean
        Dim value = GetValue(name, category)
        Return If(value Is Nothing, defaultValue, Boolean.Parse(value))
    End Function

End Class
