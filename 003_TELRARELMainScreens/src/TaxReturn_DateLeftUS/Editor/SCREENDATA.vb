Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_DateLeftUS.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property LivedInUSYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseUSReturnYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USReturnYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If LivedInUSYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(LivedInUSYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        LivedInUSYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        LivedInUSYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseLivedInUSYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseUSReturnYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseUSReturnYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseUSReturnYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseUSReturnYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USReturnYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USReturnYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USReturnYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USReturnYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
