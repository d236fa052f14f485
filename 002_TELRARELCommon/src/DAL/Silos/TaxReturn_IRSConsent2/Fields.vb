' Column names of the TaxReturn_IRSConsent2 result set, used as DataRow keys by the cache item's
' filter and by the API's change log and read-back.
Namespace DAL.Silos.TaxReturn_IRSConsent2
Public Module Fields
    ''' <summary>
    ''' Null values here pass the row-security filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public IRSCONSENT2FIRSTNAME As String = "IRSCONSENT2FIRSTNAME"
    Public IRSCONSENT2LASTNAME As String = "IRSCONSENT2LASTNAME"
    Public IRSCONSENT2YNANSWERID As String = "IRSCONSENT2YNANSWERID"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public WINSCREENID As String = "WINSCREENID"
    Public VERSIONNO As String = "VERSIONNO"
    Public HASCONSENT As String = "HASCONSENT"
End Module
End Namespace
