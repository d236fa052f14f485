Namespace DAL.Silos.TaxReturn_TermsConsent
''' <summary>
''' The IDs this silo names ProcTypeIDEnum: DBProcData IDs of its procedures (usp_GetTaxReturn_TermsConsent, usp_SaveTaxReturn_TermsConsent) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcTypeIDEnum
    GET_SINGLE = 19254
    SAVE = 19257
End Enum
End Namespace
