Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_USTaxPaid.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property IRSYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USStateTaxYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USTaxYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If IRSYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(IRSYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        IRSYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        IRSYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USStateTaxYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USStateTaxYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USStateTaxYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USStateTaxYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USTaxYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USTaxYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USTaxYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USTaxYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
