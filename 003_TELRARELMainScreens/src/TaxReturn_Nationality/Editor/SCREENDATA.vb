Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_Nationality.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    ''' <summary>
    ''' Because this is a Module, these properties are shared by every use of this editor in the
    ''' process. CacheItem is checked against the TaxReturn_Nationality cache, and each _CACHEITEM
    ''' is checked against the cache of its combo box's list.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property ExpatriatedYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property GreenCardYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property LivedUSYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property NationalityCountry1IDComboBox_CACHEITEM As CacheItem
    Public Property NationalityCountry2IDComboBox_CACHEITEM As CacheItem
    Public Property NationalityCountry3IDComboBox_CACHEITEM As CacheItem
    Public Property NationalityTypeIDComboBox_CACHEITEM As CacheItem
    Public Property UserDependentYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property USIncomeYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property VisaTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      ' Items are checked in a fixed order, combo lists first and the record last. Only the first
      ' failing item is cleared, so several stale items are cleared one per call. An item whose
      ' ExpiryDateTime equals Date.Now already fails, because the test is <=.
      If ExpatriatedYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(ExpatriatedYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        ExpatriatedYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ExpatriatedYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The Expatriated, GreenCard, LivedUS, UserDependent and USIncome items are all checked
      ' against the YNAnswer cache, each by its own CacheItemID.
      If GreenCardYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(GreenCardYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        GreenCardYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        GreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If LivedUSYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(LivedUSYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        LivedUSYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        LivedUSYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The three nationality country items share the Country cache.
      If NationalityCountry1IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(NationalityCountry1IDComboBox_CACHEITEM.CacheItemID) OrElse
        NationalityCountry1IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NationalityCountry1IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NationalityCountry2IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(NationalityCountry2IDComboBox_CACHEITEM.CacheItemID) OrElse
        NationalityCountry2IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NationalityCountry2IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If NationalityCountry3IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(NationalityCountry3IDComboBox_CACHEITEM.CacheItemID) OrElse
        NationalityCountry3IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NationalityCountry3IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The NationalityType and VisaType items are each checked against a cache of their own.
      If NationalityTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.NationalityType.CacheExists(NationalityTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        NationalityTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NationalityTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If UserDependentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(UserDependentYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        UserDependentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        UserDependentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If USIncomeYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(USIncomeYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        USIncomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        USIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If VisaTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.VisaType.CacheExists(VisaTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        VisaTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        VisaTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' Unlike the combo items, a CacheItem of Nothing fails this check. Example: right after
      ' ShowScreen sets everything to Nothing, all the combo checks are passed over, this one
      ' fails, and IsValid returns False.
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.TaxReturn_Nationality.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      ' Reached only when the record item exists and is unexpired and every combo item that is
      ' present also passed.
      Return True
    End Function

  End Module

End Namespace
