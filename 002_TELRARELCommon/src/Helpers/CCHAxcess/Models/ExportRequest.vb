' Bundles the return IDs to export with a configuration XML string; the constructor stores both
' arguments as given, with no checks.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class ExportRequest
        Public Property ReturnId As String()
        Public Property ConfigurationXml As String
        Sub New(returnId As String(), configurationXml As String)
            Me.ReturnId = returnId
            Me.ConfigurationXml = configurationXml
        End Sub
    End Class
End Namespace
