' Records the outcome for one file group: an error flag, messages and sub-item execution IDs, all
' copied from the constructor's arguments.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class FileResult
        Public Property FileGroupID As Integer
        Public Property IsError As Boolean
        ''' <summary>
        ''' The arrays are held by reference, so later changes to the caller's array show here.
        ''' </summary>
        Public Property Messages As String()
        Public Property SubItemExecutionIDs As String()
        Sub New(fileGroupID As Integer, isError As Boolean, messages As String(), subItemExecutionIDs As String())
            Me.FileGroupID = fileGroupID
            Me.IsError = isError
            Me.Messages = messages
            Me.SubItemExecutionIDs = subItemExecutionIDs
        End Sub
    End Class
End Namespace
