Namespace DAL.Silos.TaxReturn_Main
''' <summary>
''' The IDs this silo names enumChangeLogType: DBProcData IDs of its procedures (change-log action, usp_GetTaxReturn) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum enumChangeLogType
    Update = 2
    Insert = 1
    TaxReturn = 16556
End Enum
End Namespace
