Namespace DAL.Silos.TaxCreditStatus
''' <summary>
''' The IDs this silo names SprocEnums: DBProcData IDs of its procedures (usp_GetTaxCreditStatus) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum SprocEnums
    usp_GetTaxCreditStatus = 19273
End Enum
End Namespace
