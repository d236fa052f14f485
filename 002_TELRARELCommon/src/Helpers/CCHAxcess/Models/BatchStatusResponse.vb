' Top-level answer to a batch status query: the overall BatchStatus with its description and an
' array of per-item BatchItemStatus entries, built entirely through its constructor.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class BatchStatusResponse

        Public Property BatchStatus As BatchStatus
        Public Property BatchStatusDescription As String
        Public Property Items As BatchItemStatus()

        Public Sub New(batchStatus As BatchStatus, batchStatusDescription As String, items As BatchItemStatus())
            Me.BatchStatus = batchStatus
            Me.BatchStatusDescription = batchStatusDescription
            Me.Items = items
        End Sub
    End Class

End Namespace
