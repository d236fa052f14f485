Namespace DAL.Silos.TrafficLight
''' <summary>
''' The IDs this silo names APIs: DBProcData IDs of its procedures (usp_System_GetTrafficLight) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Enum APIs
    TrafficLight = 16491
End Enum
End Namespace
