' A response payload made of TaxReturnInfo records plus a separately set TotalCount.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
  <Serializable, JsonObject>
  Public Class ReturnsResponse

    Public Property Returns As TaxReturnInfo()

    Public Property TotalCount As Int32

  End Class
End Namespace
