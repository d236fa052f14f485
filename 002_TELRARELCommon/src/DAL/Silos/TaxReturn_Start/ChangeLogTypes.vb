Namespace DAL.Silos.TaxReturn_Start
''' <summary>
''' The IDs this silo names ChangeLogTypes: DBProcData IDs of its procedures (usp_GetTaxReturn_Start) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ChangeLogTypes
    TaxReturn_Start = 19267
End Enum
End Namespace
