Namespace DAL.Silos.TaxDependent_CodeGen
''' <summary>
''' The IDs this silo names ProcNames: DBProcData IDs of its procedures (usp_GetTaxDependent_CodeGen) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ProcNames
    usp_GetTaxDependent_CodeGen = 16913
End Enum
End Namespace
