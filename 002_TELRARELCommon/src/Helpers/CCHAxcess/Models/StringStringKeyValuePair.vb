' A key/value pair of two strings that can be serialized, and whose properties stay settable after
' construction.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
  <Serializable, JsonObject>
  Public Class StringStringKeyValuePair

    Public Property Key As String

    Public Property Value As String

    Public Sub New(key As String, value As String)

      Me.Key = key
      Me.Value = value
    End Sub

  End Class

End Namespace
