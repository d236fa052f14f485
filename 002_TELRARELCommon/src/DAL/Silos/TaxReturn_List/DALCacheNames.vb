Namespace DAL.Silos.TaxReturn_List
''' <summary>
''' The IDs this silo names DALCacheNames: DBProcData IDs of its procedures (usp_GetTaxReturn_List) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum DALCacheNames
    TaxReturn_List = 16557
End Enum
End Namespace
