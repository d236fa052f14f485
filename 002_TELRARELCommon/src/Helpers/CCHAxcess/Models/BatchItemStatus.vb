' Describes how one item in a batch ended: its id, item status, response code and text, the linked
' return details and extra key-value data.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class BatchItemStatus

        Public Property ItemGuid As Guid
        Public Property ItemStatusCode As String
        Public Property ItemStatusDescription As String
        Public Property ResponseCode As String
        Public Property ResponseDescription As String
        Public Property ReturnInfo As BatchItemReturnInfo
        Public Property AdditionalInfo As StringStringKeyValuePair()

        ''' <summary>
        ''' With no parameterless constructor, Newtonsoft calls this one, matching each parameter to
        ''' a JSON property by name without regard to case.
        ''' </summary>
        Public Sub New(itemGuid As Guid, itemStatusCode As String, itemStatusDescription As String, responseCode As String, responseDescription As String, returnInfo As BatchItemReturnInfo, additionalInfo As StringStringKeyValuePair())
            Me.ItemGuid = itemGuid
            Me.ItemStatusCode = itemStatusCode
            Me.ItemStatusDescription = itemStatusDescription
            Me.ResponseCode = responseCode
            Me.ResponseDescription = responseDescription
            Me.ReturnInfo = returnInfo
            Me.AdditionalInfo = additionalInfo
        End Sub
    End Class

End Namespace
