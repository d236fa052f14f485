' Keeps the editor's record row and its yes/no lookup list as module-level cache items shared
' across the project. IsValid says whether they are still current and clears any stale item it
' finds.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSPrivatePension.Editor
  Module SCREENDATA

#Region "Properties"

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem

#End Region

#Region "Functions"

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      ' A row the data layer no longer holds, or one whose expiry is now or past, is set to
      ' Nothing and fails the check.
      If RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheExists(CacheItem.CacheItemID) = False OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      ' A missing lookup item still passes. Only a present but stale one is cleared and returns
      ' False.
      If NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM Is Nothing = False Then
        If RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False OrElse
          NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True

    End Function

#End Region

  End Module

End Namespace
