' Wraps one authorization token string in an object that Newtonsoft can serialize as JSON.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class AuthorizationToken

        Public Property Token As String

        Public Sub New(token As String)
            Me.Token = token
        End Sub

    End Class

End Namespace
