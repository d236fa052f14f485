' Holds the cache expiry run after each save, which for this silo clears nothing.
Namespace DAL.Silos.CCHTaxReturnImport
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()

        End Sub

    End Class
End Namespace
