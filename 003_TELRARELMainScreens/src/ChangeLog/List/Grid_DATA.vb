' Keeps one module-wide cache item for the change log list grid and reports whether that item is
' still usable.
Namespace ChangeLog.List
Module Grid_DATA

#Region "Module Fields"
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
#End Region

#Region "IsValid Method (for use by parent screen to validate the cache item in the grid)"
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        Else
            If TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Cleared so that later calls fail at the Nothing check without another cache
                ' lookup.
                CacheItem = Nothing
                Return False
            End If
        End If

        Return True

    End Function
#End Region

End Module
End Namespace
