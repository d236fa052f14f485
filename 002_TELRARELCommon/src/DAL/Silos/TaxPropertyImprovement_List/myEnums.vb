Namespace DAL.Silos.TaxPropertyImprovement_List
''' <summary>
''' The IDs this silo names myEnums: DBProcData IDs of its procedures (usp_GetTaxPropertyImprovement_List) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class myEnums
    Friend Enum DBView
        TaxPropertyImprovement_List = 19878
    End Enum
End Class
End Namespace
