Namespace DAL.Silos.TaxEmploymentStockOption_NonUSList
''' <summary>
''' The IDs this silo names ProcNames: DBProcData IDs of its procedures (usp_GetTaxEmploymentStockOption_NonUSList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcNames
    usp_GetTaxEmploymentStockOption_NonUSList = 18912
End Enum
End Namespace
