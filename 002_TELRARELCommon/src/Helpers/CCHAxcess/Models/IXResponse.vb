' Result of an import or export run: the execution's Guid plus an array of FileResult entries,
' stored as passed.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class IXResponse
        Public Property ExecutionID As Guid
        Public Property FileResults() As FileResult()
        Sub New(executionID As Guid, fileResults As FileResult())
            Me.ExecutionID = executionID
            Me.FileResults = fileResults
        End Sub
    End Class
End Namespace
