Namespace DAL.Silos.TaxHousehold_SimpleList
''' <summary>
''' The IDs this silo names EnumSilos: DBProcData IDs of its procedures (usp_GetTaxHousehold_SimpleList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum EnumSilos
    TaxHousehold_SimpleList = 18930
End Enum
End Namespace
