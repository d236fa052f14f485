Namespace DAL.Silos.TaxHousehold_List
''' <summary>
''' The IDs this silo names EnumSilos: DBProcData IDs of its procedures (usp_GetTaxHousehold_List) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum EnumSilos
    TaxHousehold_List = 18929
End Enum
End Namespace
