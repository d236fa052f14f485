Namespace DAL.Silos.ClientExtensionType_ByProjectID
''' <summary>
''' The IDs this silo names QueryTimeouts: DBProcData IDs of its procedures (usp_GetClientExtensionType_ByProjectID) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum QueryTimeouts
    ClientExtensionType_ByProjectID_Get = 17931
End Enum
End Namespace
