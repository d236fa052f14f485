' Empties the DBFragmentField read cache held by the data layer, so later Get calls query again.
#Region "Usings"

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

#End Region

Namespace DAL.Silos.DBFragmentField

    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()

            RENNONOR.DataLayer.DBFragmentField.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
