Namespace DAL.Silos.ProviderType
''' <summary>
''' The IDs this silo names DALProc: DBProcData IDs of its procedures (usp_GetProviderType) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum DALProc
    usp_GetProviderType = 16684
End Enum
End Namespace
