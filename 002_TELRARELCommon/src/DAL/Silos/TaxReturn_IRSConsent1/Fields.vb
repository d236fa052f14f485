' Column names of the TaxReturn_IRSConsent1 result set, used as keys when reading DataRow fields;
' CLIENTID is the column the cache item filters on for row security.
Namespace DAL.Silos.TaxReturn_IRSConsent1
Public Module Fields
    ''' <summary>
    ''' Rows where this column is null are kept by the row-security filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public IRSCONSENT1DATETIME As String = "IRSCONSENT1DATETIME"
    Public IRSCONSENT1FIRSTNAME As String = "IRSCONSENT1FIRSTNAME"
    Public IRSCONSENT1LASTNAME As String = "IRSCONSENT1LASTNAME"
    Public IRSCONSENT1YNANSWERID As String = "IRSCONSENT1YNANSWERID"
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
