Namespace DAL.Silos.TaxReturn_NonUSTaxPaid
''' <summary>
''' The IDs this silo names QueryTimeoutTypeEnum: DBProcData IDs of its procedures (usp_GetTaxReturn_NonUSTaxPaid, usp_SaveTaxReturn_NonUSTaxPaid) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum QueryTimeoutTypeEnum
    GetTaxReturn_NonUSTaxPaid = 16928
    SaveTaxReturn_NonUSTaxPaid = 16935
End Enum
End Namespace
