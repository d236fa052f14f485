Namespace DAL.Silos.TaxReturn_NonUSEmployment
''' <summary>
''' The IDs this silo names SilosEnum: DBProcData IDs of its procedures (usp_GetTaxReturn_NonUSEmployment, usp_SaveTaxReturn_NonUSEmployment) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum SilosEnum
    TaxReturn_NonUSEmployment = 16842
    SaveTaxReturn_NonUSEmployment = 16848
End Enum
End Namespace
