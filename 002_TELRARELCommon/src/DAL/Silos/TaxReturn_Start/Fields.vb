' Names the columns of the TaxReturn_Start data as strings, so code can read DataRow fields by
' name, as CacheItem.ApplyLinq does with CLIENTID.
Namespace DAL.Silos.TaxReturn_Start
Public Module Fields

    ''' <summary>
    ''' Each value is spelled exactly like its field name, so a lookup only works if the returned
    ''' column uses that same uppercase name.
    ''' </summary>
    Public TAXRETURNID As String = "TAXRETURNID"

    ''' <summary>
    ''' ApplyLinq filters on this column to limit rows to a web user's clients, and it keeps rows
    ''' where the column is null.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CONSENTYNANSWERID As String = "CONSENTYNANSWERID"
    Public COPYFROM_ISYES As String = "COPYFROM_ISYES"
    Public COPYFROMYNANSWERID As String = "COPYFROMYNANSWERID"
    Public COUNTRYID As String = "COUNTRYID"
    Public FROMTAXRETURNID As String = "FROMTAXRETURNID"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public VERSIONNO As String = "VERSIONNO"
    Public WINSCREENID As String = "WINSCREENID"
    Public PROFORMAYNANSWERID As String = "PROFORMAYNANSWERID"
    Public PROFORMA_ISYES As String = "PROFORMA_ISYES"

    Public VALIDATEBIRTHDATE As String = "VALIDATEBIRTHDATE"
    Public COMPOSITEVALIDATESOCIALSECURITYNO As String = "COMPOSITEVALIDATESOCIALSECURITYNO"

End Module
End Namespace
