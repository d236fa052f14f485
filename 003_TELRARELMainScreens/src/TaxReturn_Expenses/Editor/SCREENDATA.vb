Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_Expenses.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property NonUSExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_Expenses.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If NonUSExpenseYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        NonUSExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NonUSExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USExpenseYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
