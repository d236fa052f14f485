Namespace DAL.Silos.TaxEmployment
''' <summary>
''' The IDs this silo names TopLevelKeys: DBProcData IDs of its procedures (usp_SaveTaxEmployment) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum TopLevelKeys
    Tax = 16721
End Enum
End Namespace
