Namespace DAL.Silos.TaxReturn_Start
''' <summary>
''' The IDs this silo names CacheTypes: DBProcData IDs of its procedures (usp_GetTaxReturn_Start, usp_SaveTaxReturn_Start) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum CacheTypes
    TaxReturn_Start = 19267
    TaxReturn_StartSave = 19268
End Enum
End Namespace
