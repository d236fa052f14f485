' Holds public string fields naming the columns of the TaxFBAR_List MasterData table, each value
' equal to its field name. Because they are fields rather than constants, code can reassign them
' at run time.
Namespace DAL.Silos.TaxFBAR_List


Public Module Fields

#Region " Enumerations "

#End Region

#Region " SqlParameters "

#End Region

#Region " MasterData Fields "
  Public ACCOUNTREF As String = "ACCOUNTREF"
  Public BANKNAME As String = "BANKNAME"
  Public TAXFBARID As String = "TAXFBARID"
  Public TAXRETURNID As String = "TAXRETURNID"

  Public ACCOUNTOWNERSHIPTYPENAME As String = "ACCOUNTOWNERSHIPTYPENAME"
  Public CLIENTID As String = "CLIENTID"
  Public COUNTRYNAME As String = "COUNTRYNAME"
  Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"


#Region " Class Extensions "
  ''' <summary>
  ''' These three names sit in a nested region but are used the same way as those above.
  ''' </summary>
  Public FBARACCOUNTTYPENAME As String = "FBARACCOUNTTYPENAME"
  Public USDHIGHESTPEAKBALANCE As String = "USDHIGHESTPEAKBALANCE"
  Public USDYEARENDBALANCE As String = "USDYEARENDBALANCE"

#End Region

#End Region

End Module
End Namespace
