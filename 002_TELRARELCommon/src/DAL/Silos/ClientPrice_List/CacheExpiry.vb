' Holds no members, so no expiry is defined here.
Namespace DAL.Silos.ClientPrice_List
Public Class CacheExpiry

End Class
End Namespace
