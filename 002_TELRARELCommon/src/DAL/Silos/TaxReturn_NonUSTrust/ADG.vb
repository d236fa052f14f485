Namespace DAL.Silos.TaxReturn_NonUSTrust
''' <summary>
''' The IDs this silo names ADG: DBProcData IDs of its procedures (usp_GetTaxReturn_NonUSTaxPaid, usp_GetTaxReturn_NonUSTrust) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ADG
    TaxReturn_NonUSTaxPaid = 16928
    TaxReturn_NonUSTrust = 16884
End Enum
End Namespace
