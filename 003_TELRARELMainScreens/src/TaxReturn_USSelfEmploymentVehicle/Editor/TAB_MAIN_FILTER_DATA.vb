Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_USSelfEmploymentVehicle.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module TAB_MAIN_FILTER_DATA

    Public Property TaxSelfEmploymentID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If TaxSelfEmploymentID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheExists(TaxSelfEmploymentID_CACHEITEM.CacheItemID) OrElse
        TaxSelfEmploymentID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxSelfEmploymentID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
