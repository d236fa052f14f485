Namespace DAL.Silos.TaxGift_TSJTypeCodeGen
''' <summary>
''' The IDs this silo names EnumDAL: DBProcData IDs of its procedures (usp_GetTaxGift_TSJTypeCodeGen) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class EnumDAL
    Friend Enum ApiRoutine
        TaxGift_TSJTypeCodeGen_Get = 20009
    End Enum
End Class
End Namespace
