' Holds the outcome of one HTTP call, and ErrorMessage turns a failed call into a single readable
' line.
Imports Newtonsoft.Json.Linq

Namespace Helpers.CCHAxcess
    Public Class HttpResult

        Public ReadOnly Property ErrorMessage() As String
            Get
                If Success Then
                    Return Nothing
                Else
                    ' CInt gives the numeric code, so status 404, reason Not Found and body x
                    ' yield the text 404 Not Found: x.
                    Return String.Format("{0} {1}: {2}", CInt(StatusCode), ReasonPhrase, ResponseBody)
                End If
            End Get
        End Property

        Public Property Success As Boolean
        Public Property ResponseBody As String
        Public Property ReasonPhrase As String
        Public Property StatusCode As System.Net.HttpStatusCode

    End Class
End Namespace
