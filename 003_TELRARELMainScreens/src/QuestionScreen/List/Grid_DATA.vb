' Tracks the cache entries behind the question list grid and reports whether they still hold,
' clearing any stale entry so later checks fail until it is reassigned.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.Helpers.RENNONOR

Namespace QuestionScreen.List
Friend Module Grid_DATA

   ' *
   ' * Caching (these could probably go into their own specific class - BUT they will do, for now)
   ' *
   ' ****************************
   Public Property CacheItem As Common.DAL.Framework.CacheItem
   Public Property WinScreenID_CACHEITEM As Common.DAL.Framework.CacheItem

   ' *
   ' * Determine data validity
   ' *
   ' --------------------------------------------------------------------------------
   Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then
         Return False

      ElseIf Not DataLayer.QuestionScreen.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
         CacheItem = Nothing
         Return False

      ElseIf (Not WinScreenID_CACHEITEM Is Nothing) AndAlso (Not DataLayer.WinScreen.CacheExists(WinScreenID_CACHEITEM.CacheItemID) Or Date.Compare(WinScreenID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
         WinScreenID_CACHEITEM = Nothing
         Return False
      End If

      Return True

   End Function

End Module
End Namespace
