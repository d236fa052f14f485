Namespace DAL.Silos.DBUser_SimpleList
''' <summary>
''' The IDs this silo names ROOTENUM: DBProcData IDs of its procedures (usp_GetDBUser_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ROOTENUM
    DBUSER_SIMPLELIST = 16771
End Enum
End Namespace
