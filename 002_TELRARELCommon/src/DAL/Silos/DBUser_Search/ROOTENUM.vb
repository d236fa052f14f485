Namespace DAL.Silos.DBUser_Search
''' <summary>
''' The IDs this silo names ROOTENUM: DBProcData IDs of its procedures (usp_GetDBUser_Search) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ROOTENUM
    DBUSER_SEARCH = 17838
End Enum
End Namespace
