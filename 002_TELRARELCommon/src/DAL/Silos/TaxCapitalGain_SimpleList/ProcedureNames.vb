Namespace DAL.Silos.TaxCapitalGain_SimpleList
''' <summary>
''' The IDs this silo names ProcedureNames: DBProcData IDs of its procedures (usp_GetTaxCapitalGain_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcedureNames
    usp_GetTaxCapitalGain_SimpleList = 16998
End Enum
End Namespace
