' Pairs the file data strings to import with a configuration XML string; the constructor stores
' both as given, with no checks.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class ImportRequest
        Public Property FileDataList() As String()
        Public Property ConfigurationXml As String

        Sub New(fileDataList As String(), configurationXml As String)
            Me.FileDataList = fileDataList
            Me.ConfigurationXml = configurationXml
        End Sub
    End Class
End Namespace
