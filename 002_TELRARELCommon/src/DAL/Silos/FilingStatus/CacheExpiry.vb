' Declares an empty FilingStatus CacheExpiry class that has no members.
Imports Newtonsoft.Json
Namespace DAL.Silos.FilingStatus
Public Class CacheExpiry
End Class
End Namespace
