' Holds the screen's cached data layer results as module-level state shared across the namespace.
' IsValid reports whether those results can still be used.
Namespace TaxReturn_BFR.Editor
  Module SCREENDATA

#Region " Screen Data "
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

#Region " ComboBox Data "
    Public Property BFRYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property SpouseBFRYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
#End Region

#End Region

    Public Function IsValid() As Boolean

      Select Case True

        ' The checks run in order and stop at the first stale item, which is cleared, so one call
        ' clears at most one item.
        Case CacheItem Is Nothing
          Return False

        Case Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now
          CacheItem = Nothing
          Return False

        ' A combo cache that is Nothing counts as valid; only an existing one that is gone or
        ' expired fails, and an expiry equal to Date.Now already counts as expired.
        Case Not BFRYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(BFRYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse BFRYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)
          BFRYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False

        Case Not SpouseBFRYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseBFRYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse SpouseBFRYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)
          SpouseBFRYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False

        Case Else
          Return True

      End Select
    End Function

  End Module
End Namespace
