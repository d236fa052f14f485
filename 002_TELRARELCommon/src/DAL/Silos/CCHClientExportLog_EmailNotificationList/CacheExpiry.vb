' Declares an empty cache-expiry class with no members for this silo.
Namespace DAL.Silos.CCHClientExportLog_EmailNotificationList

    Public Class CacheExpiry

    End Class

End Namespace
