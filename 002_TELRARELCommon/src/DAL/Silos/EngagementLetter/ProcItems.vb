Namespace DAL.Silos.EngagementLetter
''' <summary>
''' The IDs this silo names ProcItems: DBProcData IDs of its procedures (usp_GetEngagementLetter, usp_SaveEngagementLetter) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcItems
    usp_GetEngagementLetter = 18681
    usp_SaveEngagementLetter = 19259
End Enum
End Namespace
