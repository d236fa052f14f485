Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_PFIC.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property PFICCriteriaYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property PFICStatementYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property PFICYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_PFIC.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If PFICCriteriaYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(PFICCriteriaYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        PFICCriteriaYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        PFICCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If PFICStatementYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(PFICStatementYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        PFICStatementYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        PFICStatementYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If PFICYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(PFICYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        PFICYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        PFICYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
