' Declares an empty CacheExpiry class for the change-log report list.
Namespace DAL.Silos.ChangeLog_ReportList
Public Class CacheExpiry

End Class
End Namespace
