Namespace DAL.Silos.TaxEmploymentStockOption_NonUSSimpleList
''' <summary>
''' The IDs this silo names ProcNames: DBProcData IDs of its procedures (usp_GetTaxEmploymentStockOption_NonUSSimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcNames
    usp_GetTaxEmploymentStockOption_NonUSSimpleList = 18913
End Enum
End Namespace
