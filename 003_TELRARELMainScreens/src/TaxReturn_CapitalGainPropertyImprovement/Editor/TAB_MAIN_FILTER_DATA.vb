Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_CapitalGainPropertyImprovement.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module TAB_MAIN_FILTER_DATA

    Public Property TaxCapitalGainPropertyID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If TaxCapitalGainPropertyID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheExists(TaxCapitalGainPropertyID_CACHEITEM.CacheItemID) OrElse
        TaxCapitalGainPropertyID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxCapitalGainPropertyID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
