Namespace DAL.Silos.TaxReturn_ResetCCHExport
''' <summary>
''' The IDs this silo names CacheDuration: DBProcData IDs of its procedures (usp_ProcessTaxReturn_ResetCCHExport) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum CacheDuration
    TaxReturn_ResetCCHExport = 20812
End Enum
End Namespace
