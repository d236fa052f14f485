Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_Gift.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property GivenGiftYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property ReceivedGiftYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_Gift.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If GivenGiftYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(GivenGiftYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        GivenGiftYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        GivenGiftYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If ReceivedGiftYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(ReceivedGiftYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        ReceivedGiftYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ReceivedGiftYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
