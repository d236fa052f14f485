Imports TELRAREL.Common.DAL.Framework

Namespace Client.Details

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    ''' <summary>
    ''' The client record's own cache entry. Unlike the combo entries, IsValid treats Nothing here
    ''' as invalid, so the screen data counts as stale until this is set after a load.
    ''' </summary>
    Public Property CacheItem As CacheItem
    ''' <summary>
    ''' Combo box list entries. Nothing means not cached yet, and IsValid skips it rather than
    ''' failing. Admin, SalesPerson and TaxContact are all checked against the same
    ''' DBUser_SimpleList cache.
    ''' </summary>
    Public Property AdminUIDComboBox_CACHEITEM As CacheItem
    Public Property AffiliationIDComboBox_CACHEITEM As CacheItem
    Public Property CurrentCountryIDComboBox_CACHEITEM As CacheItem
    Public Property OfficeIDComboBox_CACHEITEM As CacheItem
    Public Property PhoneCodeCountryIDComboBox_CACHEITEM As CacheItem
    Public Property SalesPersonUIDComboBox_CACHEITEM As CacheItem
    Public Property TaxContactUIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      ' An entry stays valid only while the data layer still holds its ID and its expiry is still
      ' ahead. An expiry exactly equal to Date.Now already counts as expired.
      If AdminUIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AdminUIDComboBox_CACHEITEM.CacheItemID) OrElse
        AdminUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ' Returning at once means the later entries are not examined in this call, so each call
        ' clears at most one entry.
        AdminUIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If AffiliationIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Affiliation.CacheExists(AffiliationIDComboBox_CACHEITEM.CacheItemID) OrElse
        AffiliationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        AffiliationIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If CurrentCountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(CurrentCountryIDComboBox_CACHEITEM.CacheItemID) OrElse
        CurrentCountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        CurrentCountryIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If OfficeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeIDComboBox_CACHEITEM.CacheItemID) OrElse
        OfficeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        OfficeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' Phone codes are checked against Country_PhoneCode, not the Country list used for
      ' CurrentCountryID.
      If PhoneCodeCountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country_PhoneCode.CacheExists(PhoneCodeCountryIDComboBox_CACHEITEM.CacheItemID) OrElse
        PhoneCodeCountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        PhoneCodeCountryIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SalesPersonUIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SalesPersonUIDComboBox_CACHEITEM.CacheItemID) OrElse
        SalesPersonUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SalesPersonUIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If TaxContactUIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TaxContactUIDComboBox_CACHEITEM.CacheItemID) OrElse
        TaxContactUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxContactUIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The client entry is checked last. When a combo entry fails first, the client entry is kept
      ' untouched.
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.Client.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      ' Reached only when every combo entry is either Nothing or present and unexpired, and the
      ' client entry is present and unexpired.
      Return True
    End Function

  End Module

End Namespace
