Namespace DAL.Silos.WorkflowAction_SimpleList
''' <summary>
''' The IDs this silo names CacheDesc: DBProcData IDs of its procedures (usp_GetWorkflowAction_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum CacheDesc
    _WorkflowAction_SimpleList = 17833
End Enum
End Namespace
