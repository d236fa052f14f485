' Names the columns of the usp_GetTaxReturn_WebList result, which the cache item filter reads from
' each cached row.
Namespace DAL.Silos.TaxReturn_WebList

 Public Module Fields

  Public TAXRETURNID As String = "TAXRETURNID"
  Public TAXRETURNSTATUSID As String = "TAXRETURNSTATUSID"
  Public TAXRETURNTYPENAME As String = "TAXRETURNTYPENAME"
  Public TAXYEAR As String = "TAXYEAR"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  Public CONSENTYNANSWERID As String = "CONSENTYNANSWERID"
  ''' <summary>
  ''' A null value keeps the row under WebUID filtering, and otherwise it must be one of that user's
  ''' row-security client IDs.
  ''' </summary>
  Public CLIENTID As String = "CLIENTID"
  ''' <summary>
  ''' This is read as a non-null Boolean, and an open-only request drops rows where it is false.
  ''' </summary>
  Public TAXRETURNSTATUSID_ISOPEN As String = "TAXRETURNSTATUSID_ISOPEN"
  Public FIRSTNAME As String = "FIRSTNAME"
  Public LASTNAME As String = "LASTNAME"
  Public MIDDLENAME As String = "MIDDLENAME"
  Public IRSCONSENT1YNANSWERID As String = "IRSCONSENT1YNANSWERID"
  Public IRSCONSENT2YNANSWERID As String = "IRSCONSENT2YNANSWERID"
  Public TERMSCONSENTYNANSWERID As String = "TERMSCONSENTYNANSWERID"
  Public WEBTAXRETURNSTATUSNAME As String = "WEBTAXRETURNSTATUSNAME"

 End Module

End Namespace
