' Bundles the user name, password and realm given at construction with three fixed values, and
' exposes them read-only so a credential cannot change after it is made.
Namespace Helpers.CCHAxcess.Models

    <Serializable()>
    <Newtonsoft.Json.JsonObjectAttribute()>
    Public Class CCHCredential

        Public ReadOnly Property UserName As String
        ''' <summary>
        ''' UserSid, AdfsPilotLoginCode and IsInternal come only from their initializers, because
        ''' the constructor never sets them, so every credential carries the same values for them.
        ''' </summary>
        Public ReadOnly Property UserSid As String = "HARBORVIEW"
        Public ReadOnly Property Password As String
        Public ReadOnly Property Realm As String
        Public ReadOnly Property AdfsPilotLoginCode As String = "HARBORVIEW"
        Public ReadOnly Property IsInternal As Boolean = True

        Public Sub New(userName As String, password As String, realm As String)
            Me.UserName = userName
            Me.Password = password
            Me.Realm = realm
        End Sub

    End Class

End Namespace
