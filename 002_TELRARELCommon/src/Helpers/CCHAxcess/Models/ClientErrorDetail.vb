' One entry of an error report: the client it concerns, its row number, its level and type codes,
' and the individual messages attached to it.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientErrorDetail
        Public Property ErrorLevel As Integer
        Public Property ErrorType As Integer
        Public Property Messages As ClientErrorMessage()
        Public Property RowNumber As Long
        Public Property ClientID As String
        Public Property ClientName As String
        Public Property ClientSubID As String
        Public Property IsLinked As Boolean
    End Class
End Namespace
