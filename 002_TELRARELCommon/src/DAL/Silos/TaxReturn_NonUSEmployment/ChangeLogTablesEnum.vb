Namespace DAL.Silos.TaxReturn_NonUSEmployment
''' <summary>
''' The IDs this silo names ChangeLogTablesEnum: DBProcData IDs of its procedures (usp_GetTaxReturn_NonUSEmployment) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum ChangeLogTablesEnum
    TaxReturn_NonUSEmployment = 16842
End Enum
End Namespace
