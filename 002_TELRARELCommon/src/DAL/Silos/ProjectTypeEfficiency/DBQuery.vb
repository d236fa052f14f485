Namespace DAL.Silos.ProjectTypeEfficiency
''' <summary>
''' The IDs this silo names DBQuery: DBProcData IDs of its procedures (usp_DeleteProjectTypeEfficiency, usp_GetProjectTypeEfficiency, usp_SaveProjectTypeEfficiency) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum DBQuery
    usp_GetProjectTypeEfficiency = 17799
    usp_SaveProjectTypeEfficiency = 17813
    usp_DeleteProjectTypeEfficiency = 17786
End Enum
End Namespace
