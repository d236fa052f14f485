' Declares an empty class; this namespace defines no cache-expiry routines.
Namespace DAL.Silos.TeamHoliday_List
Public Class CacheExpiry

End Class
End Namespace
