' Empties the whole ProjectComplexityValue cache held by RENNONOR.DataLayer after a save or
' delete, so later reads reload from the database.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectComplexityValue
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.ProjectComplexityValue.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.ProjectComplexityValue.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
