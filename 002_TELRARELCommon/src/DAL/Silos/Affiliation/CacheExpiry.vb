Namespace DAL.Silos.Affiliation
''' <summary>
''' Empties the lists that show affiliations after one is saved or deleted: the affiliation list
''' itself and the client lists that carry its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Affiliation.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
