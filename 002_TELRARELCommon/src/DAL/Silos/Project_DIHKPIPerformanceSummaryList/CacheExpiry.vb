' Declares CacheExpiry for this list; the class has no members.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.Project_DIHKPIPerformanceSummaryList
Public Class CacheExpiry
End Class
End Namespace
