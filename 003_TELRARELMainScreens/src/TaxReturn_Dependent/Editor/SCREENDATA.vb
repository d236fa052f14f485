Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_Dependent.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property DependentYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property HOHContributionYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseDependentYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_Dependent.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If DependentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(DependentYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        DependentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        DependentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If HOHContributionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(HOHContributionYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        HOHContributionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        HOHContributionYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseDependentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseDependentYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseDependentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseDependentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
