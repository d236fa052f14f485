Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_PropertyExpense.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module TAB_MAIN_FILTER_DATA

    Public Property TaxPropertyID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If TaxPropertyID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxProperty_SimpleList.CacheExists(TaxPropertyID_CACHEITEM.CacheItemID) OrElse
        TaxPropertyID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxPropertyID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
