Namespace DAL.Silos.TaxReturn_ReadyToSendToCCH
''' <summary>
''' The IDs this silo names CacheKey: DBProcData IDs of its procedures (usp_GetTaxReturn_ReadyToSendToCCH, usp_ProcessTaxReturn_ReadyToSendToCCH) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum CacheKey
    ReportData = 19906
    ExecuteProc = 16960
End Enum
End Namespace
