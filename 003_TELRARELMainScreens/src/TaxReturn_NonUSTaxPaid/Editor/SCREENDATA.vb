Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_NonUSTaxPaid.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property NonUSTaxYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NonUSTaxYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSTaxYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSTaxYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSTaxYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
