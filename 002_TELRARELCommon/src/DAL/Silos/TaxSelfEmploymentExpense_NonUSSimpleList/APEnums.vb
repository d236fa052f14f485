Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList
''' <summary>
''' The IDs this silo names APEnums: DBProcData IDs of its procedures (usp_GetTaxSelfEmploymentExpense_NonUSSimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class APEnums
    Friend Enum CacheExpiry
        TaxSelfEmploymentExpense_NonUSSimpleList = 17007
    End Enum
    Friend Enum MaxRows
        TaxSelfEmploymentExpense_NonUSSimpleList = 17007
    End Enum
    Friend Enum QueryTimeout
        TaxSelfEmploymentExpense_NonUSSimpleList = 17007
    End Enum
End Class
End Namespace
