' Declares an empty CacheExpiry class in this silo's namespace, with no members.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxReturn_WinScreenList
Public Class CacheExpiry

End Class
End Namespace
