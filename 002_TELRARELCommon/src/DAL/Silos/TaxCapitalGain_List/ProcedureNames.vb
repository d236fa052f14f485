Namespace DAL.Silos.TaxCapitalGain_List
''' <summary>
''' The IDs this silo names ProcedureNames: DBProcData IDs of its procedures (usp_GetTaxCapitalGain_List) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcedureNames
    usp_GetTaxCapitalGain_List = 16774
End Enum
End Namespace
