' Declares a class that has no members and no behaviour.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_DIRKPIPerformanceList
Public Class CacheExpiry
End Class
End Namespace
