Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_FEIE.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property FEIEYearComboBox_CACHEITEM As CacheItem
    Public Property SpouseFEIEYearComboBox_CACHEITEM As CacheItem
    Public Property FEIEYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseFEIEYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_FEIE.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If FEIEYearComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.CalendarYear.CacheExists(FEIEYearComboBox_CACHEITEM.CacheItemID) OrElse
        FEIEYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FEIEYearComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseFEIEYearComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.CalendarYear.CacheExists(SpouseFEIEYearComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseFEIEYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseFEIEYearComboBox_CACHEITEM = Nothing
        Return False
      End If
      If FEIEYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(FEIEYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        FEIEYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FEIEYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseFEIEYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseFEIEYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseFEIEYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseFEIEYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
