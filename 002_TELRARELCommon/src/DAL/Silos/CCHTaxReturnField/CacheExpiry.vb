' Empties the shared CCHTaxReturnField cache list held by RENNONOR.DataLayer, so the next Get
' there queries the database; save and delete clear it identically.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHTaxReturnField

    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnField.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnField.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
