Namespace DAL.Silos.EngagementLetter_Accepted
''' <summary>
''' The IDs this silo names ProcItems: DBProcData IDs of its procedures (usp_ProcessEngagementLetter_Accepted) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcItems
    usp_ProcessEngagementLetter_Accepted = 19986
End Enum
End Namespace
