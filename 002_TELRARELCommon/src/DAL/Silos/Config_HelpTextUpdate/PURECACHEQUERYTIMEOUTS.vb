Namespace DAL.Silos.Config_HelpTextUpdate
''' <summary>
''' The IDs this silo names PURECACHEQUERYTIMEOUTS: DBProcData IDs of its procedures (usp_ProcessConfig_HelpTextUpdate) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum PURECACHEQUERYTIMEOUTS
    Config_HelpTextUpdate = 19332
End Enum
End Namespace
