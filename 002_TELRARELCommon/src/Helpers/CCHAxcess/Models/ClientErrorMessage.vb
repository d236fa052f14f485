' A single error code with its description, carried in ClientErrorDetail.Messages.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientErrorMessage
        Public Property ErrorCode As String
        Public Property ErrorDescription As String
    End Class
End Namespace
