Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_USInterest.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property USInterestForm1099AnswerTypeIDComboBox_CACHEITEM As CacheItem
    Public Property USInterestYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_USInterest.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If USInterestForm1099AnswerTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Form1099AnswerType.CacheExists(USInterestForm1099AnswerTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        USInterestForm1099AnswerTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USInterestForm1099AnswerTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USInterestYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USInterestYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USInterestYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USInterestYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
