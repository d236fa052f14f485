Namespace DAL.Silos.Project_SimpleList
''' <summary>
''' The IDs this silo names DALProc: DBProcData IDs of its procedures (usp_GetProject_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum DALProc
    usp_GetProject_SimpleList = 17821
End Enum
End Namespace
