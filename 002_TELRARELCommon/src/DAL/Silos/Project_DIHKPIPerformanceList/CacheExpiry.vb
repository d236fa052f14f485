' Declares CacheExpiry as a public class with no members.
Namespace DAL.Silos.Project_DIHKPIPerformanceList
  Public Class CacheExpiry

  End Class
End Namespace
