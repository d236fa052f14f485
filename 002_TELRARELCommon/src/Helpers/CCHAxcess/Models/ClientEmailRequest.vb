' Request body that wraps a single ClientEmail in a one-element array, together with the owning
' client identifier.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientEmailRequest

        Property ClientEmail As ClientEmail()
        Property ClientId As String
        Property ClientSubordinateId As String

        Public Sub New(ByVal clientEmail As ClientEmail, ByVal clientId As String)
            Dim email As ClientEmail() = {clientEmail}
            Me.ClientEmail = email
            Me.ClientId = clientId
            ' Subordinate id is always set to an empty string rather than left Nothing.
            Me.ClientSubordinateId = String.Empty
        End Sub

    End Class

End Namespace
