Namespace DAL.Silos.DBWebCacheExpiry
''' <summary>
''' Declares no members. Saving an expiry entry changes no cached list.
''' </summary>
Public Class CacheExpiry
End Class
End Namespace
