' Holds the module-wide cache items for the loaded engagement letter and the currency list, shared
' by DataBinder and the rest of the screen.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common

Namespace EngagementLetter.Editor

  Module SCREENDATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns False and clears the stale item when the letter item is missing, absent from the
    ''' data layer cache, or past its expiry. The currency item is checked the same way, but only
    ''' when it is set.
    ''' </summary>
    Public Function IsValid() As Boolean

      If SCREENDATA.CacheItem Is Nothing Then
        Return False
      ElseIf Not Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheExists(SCREENDATA.CacheItem.CacheItemID) _
          Or SCREENDATA.CacheItem.ExpiryDateTime <= Date.Now Then
        SCREENDATA.CacheItem = Nothing
        Return False
      End If

      If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM Is Nothing Then
        If Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(SCREENDATA.CurrencyIDComboBox_CACHEITEM.CacheItemID) _
            Or SCREENDATA.CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module

End Namespace
