Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_NonUSEmployment.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property NonUSEmploymentYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NonUSEmploymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSEmploymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSEmploymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
