Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_USDividend.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property SECURITYGROUPNAME As CacheItem
    Public Property USDividendForm1099AnswerTypeIDComboBox_CACHEITEM As CacheItem
    Public Property USDividendYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If USDividendForm1099AnswerTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Form1099AnswerType.CacheExists(USDividendForm1099AnswerTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        USDividendForm1099AnswerTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USDividendForm1099AnswerTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USDividendYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USDividendYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USDividendYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USDividendYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.TaxReturn_USDividend.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
