Namespace DAL.Silos.ClientPrice_PrevYear
''' <summary>
''' Column names read from usp_GetClientPrice_PrevYear rows.
''' </summary>
Public Module Fields
    Public CLIENTFULLPRICETEXT As String = "CLIENTFULLPRICETEXT"
    Public CLIENTPRICE As String = "CLIENTPRICE"
    Public CLIENTPRICETEXT As String = "CLIENTPRICETEXT"
    Public CURRENCYID As String = "CURRENCYID"
End Module
End Namespace
