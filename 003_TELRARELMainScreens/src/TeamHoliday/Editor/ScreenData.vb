' Holds the cached team holiday row and location list for the editor, shared through the whole
' process. IsValid reports whether these caches can still be used, and clears any item that has
' expired or that the data layer no longer holds.
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo
Imports RalnoRo.WinForms.Helpers

Namespace TeamHoliday.Editor

  Module SCREENDATA

    Property CacheItem As CacheItem

    Property LocationIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean

      ' A missing team holiday item is always invalid.
      If CacheItem Is Nothing Then
        IsValid = False
      ElseIf (Not RENNONOR.DataLayer.TeamHoliday.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now() Then
        CacheItem = Nothing
        IsValid = False
      ElseIf Not LocationIDComboBox_CACHEITEM Is Nothing AndAlso ((Not RENNONOR.DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID)) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now()) Then
        LocationIDComboBox_CACHEITEM = Nothing
        IsValid = False
      Else
        IsValid = True
      End If
    End Function

  End Module

End Namespace
