' Carries an error's status code and message, both kept as plain strings.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class ErrorResponseBody
        Public Property StatusCode As String
        Public Property Message As String
    End Class
End Namespace
