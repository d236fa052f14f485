' Error payload whose identifier and status code are nullable, so a response that omits them
' leaves them Nothing rather than zero.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientError
        Property ErrorId As Long?
        Property ErrorMessage As String
        Property CorrelationId As Guid
        Property StatusCode As Integer?
        Property StatusMessage As String
    End Class
End Namespace
