Namespace DAL.Silos.TaxReturn_TermsConsent
    ''' <summary>
    ''' Column names of the terms-consent result set, used to read row values by name, as ApplyLinq
    ''' does for CLIENTID.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' The column ApplyLinq filters on against the user's allowed client IDs.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TERMSCONSENTYNANSWERID As String = "TERMSCONSENTYNANSWERID"
        Public WINSCREENID As String = "WINSCREENID"
        Public VERSIONNO As String = "VERSIONNO"
        Public HASCONSENT As String = "HASCONSENT"

    End Module


End Namespace
