Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_USEmploymentIncome.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USEmploymentYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USEmploymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USEmploymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USEmploymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
