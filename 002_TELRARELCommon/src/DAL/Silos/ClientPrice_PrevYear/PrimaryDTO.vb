Namespace DAL.Silos.ClientPrice_PrevYear
''' <summary>
''' The IDs this silo names PrimaryDTO: DBProcData IDs of its procedures (usp_GetClientPrice_PrevYear) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum PrimaryDTO
    ClientPrice_PrevYear = 20133
End Enum
End Namespace
