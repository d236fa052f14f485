' Keeps the editor record's cached row in one shared place. The DataBinder sets it on load and
' clears it for inserts.
Option Explicit On
Option Strict On
Option Infer On

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TeamLeaveBlackout.Editor

Friend Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' A cache entry is dropped once the data layer no longer has it or its expiry has passed.
        If Not RENNONOR.DataLayer.TeamLeaveBlackout.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

End Namespace
