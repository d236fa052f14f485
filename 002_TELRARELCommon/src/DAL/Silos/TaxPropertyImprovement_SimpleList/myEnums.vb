Namespace DAL.Silos.TaxPropertyImprovement_SimpleList
''' <summary>
''' The IDs this silo names myEnums: DBProcData IDs of its procedures (usp_GetTaxPropertyImprovement_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class myEnums
    Friend Enum DBView
        TaxPropertyImprovement_SimpleList = 19948
    End Enum
End Class
End Namespace
