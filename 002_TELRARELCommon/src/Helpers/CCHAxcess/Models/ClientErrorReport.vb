' Top-level error report whose Details array holds the ClientErrorDetail entries.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientErrorReport
        Public Property Details As ClientErrorDetail()
    End Class
End Namespace
