' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.TrafficLight
Public Class CacheExpiry
End Class
End Namespace
