' Keeps the team leave grid's cache item. IsValid returns True only while the item is set, its ID
' is in the TeamLeave_List cache and it has not expired, and it clears the item otherwise.
Namespace TeamLeave.List
Friend Module Grid_DATA

#Region "Component Code"

#End Region

#Region "Framework Code"

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not Common.Helpers.RENNONOR.DataLayer.TeamLeave_List.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now() Then

            CacheItem = Nothing

            Return False

        End If

        Return True

    End Function

#End Region

End Module
End Namespace
