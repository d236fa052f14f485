' A request body that pairs an array of return ids with an array of activity names.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
  <Serializable, JsonObject>
  Public Class ReturnLatestHistoryRequest
    Public Property ReturnId As String()
    Public Property Activities As String()

    Public Sub New(returnId As String(), activities As String())
      ' Both arrays are kept by reference, so later changes to the caller's arrays show up here.
      Me.ReturnId = returnId
      Me.Activities = activities
    End Sub

  End Class

End Namespace
