Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_PFICSale.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module TAB_MAIN_FILTER_DATA

    Public Property TaxPFICID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If TaxPFICID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheExists(TaxPFICID_CACHEITEM.CacheItemID) OrElse
        TaxPFICID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxPFICID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
