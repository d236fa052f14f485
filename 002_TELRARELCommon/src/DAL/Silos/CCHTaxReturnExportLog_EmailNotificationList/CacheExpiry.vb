' Declares CacheExpiry for this list as a class with no members.
Namespace DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList
Public Class CacheExpiry

End Class
End Namespace
