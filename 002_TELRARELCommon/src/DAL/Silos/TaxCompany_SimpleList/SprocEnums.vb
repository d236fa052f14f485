Namespace DAL.Silos.TaxCompany_SimpleList
''' <summary>
''' The IDs this silo names SprocEnums: DBProcData IDs of its procedures (usp_GetTaxCompany_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum SprocEnums
    usp_GetTaxCompany_SimpleList = 18786
End Enum
End Namespace
