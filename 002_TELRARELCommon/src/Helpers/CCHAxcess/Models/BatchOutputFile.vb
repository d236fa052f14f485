' Pairs a batch item's Guid with one file name, as a JSON-serializable record.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class BatchOutputFile
        Public Property BatchItemGuid As Guid
        Public Property FileName As String

        Public Sub New(batchItemGuid As Guid, fileName As String)
            Me.BatchItemGuid = batchItemGuid
            Me.FileName = fileName
        End Sub
    End Class

End Namespace
