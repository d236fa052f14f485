Namespace DAL.Silos.QualityDesc
''' <summary>
''' The IDs this silo names BusVar: DBProcData IDs of its procedures (usp_DeleteQualityDesc, usp_GetQualityDesc, usp_SaveQualityDesc) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class BusVar
    Friend Enum ProcCaches
        usp_GetQualityDesc = 19081
        usp_SaveQualityDesc = 19082
        usp_DeleteQualityDesc = 19083
    End Enum
End Class
End Namespace
