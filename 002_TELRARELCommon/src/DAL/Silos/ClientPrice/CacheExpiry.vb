' Clears the in-memory result caches that a change to a client price can make out of date: the
' client price cache, its list and previous-year views, and three engagement letter views. Save
' and delete each have their own entry point, but both currently empty the same six cache lists.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ClientPrice
Public Class CacheExpiry

#Region "ExpireSaveRelatedCache"

    ''' <summary>
    ''' SaveRelatedCache
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Clear drops every entry in each list, not only those for the price that changed.
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
    End Sub

#End Region

#Region "ExpireDeleteRelatedCache"

    ''' <summary>
    ''' DeleteRelatedCache
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
    End Sub

#End Region

End Class
End Namespace
