' Identifies the return, client and office tied to a batch item; Newtonsoft fills it through the
' constructor, matching parameter names to JSON fields.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class BatchItemReturnInfo

        Public Property ReturnId As String
        Public Property ClientId As String
        Public Property OfficeName As String

        Public Sub New(returnId As String, clientId As String, officeName As String)
            Me.ReturnId = returnId
            Me.ClientId = clientId
            Me.OfficeName = officeName
        End Sub
    End Class

End Namespace
