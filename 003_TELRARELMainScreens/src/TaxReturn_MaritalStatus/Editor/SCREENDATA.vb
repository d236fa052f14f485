Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_MaritalStatus.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    ''' <summary>
    ''' Module properties are shared by the whole program, so every instance of this screen sees
    ''' these items; IsValid treats Nothing here as invalid, unlike the combo items below.
    ''' </summary>
    Public Property CacheItem As CacheItem
    ''' <summary>
    ''' Each combo item is checked against the data layer class named for it in IsValid; Nothing
    ''' means not yet cached and passes.
    ''' </summary>
    Public Property InclSpouseYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property MaritalStatusIDComboBox_CACHEITEM As CacheItem
    ''' <summary>
    ''' Several Y/N items are checked against the same YNAnswer data layer, each with its own item.
    ''' </summary>
    Public Property SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseDeductionIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseGreenCardYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseLivedUSYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseLivedWithIDComboBox_CACHEITEM As CacheItem
    ''' <summary>
    ''' The three nationality country items are each checked against the Country data layer on their
    ''' own.
    ''' </summary>
    Public Property SpouseNationalityCountry1IDComboBox_CACHEITEM As CacheItem
    Public Property SpouseNationalityCountry2IDComboBox_CACHEITEM As CacheItem
    Public Property SpouseNationalityCountry3IDComboBox_CACHEITEM As CacheItem
    Public Property SpouseNationalityTypeIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseVisaTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      ' The main item fails when it is Nothing, no longer in the TaxReturn_MaritalStatus cache, or
      ' expired; an expiry equal to Date.Now already counts as expired.
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        ' Clearing it makes the next call fail on Nothing at once, without asking the data layer.
        CacheItem = Nothing
        ' When the main item fails, no combo item is looked at in this call.
        Return False
      End If
      ' A combo item of Nothing skips the check through AndAlso, so combos that were never cached
      ' do not make the screen invalid.
      If InclSpouseYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(InclSpouseYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        InclSpouseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ' Once cleared, this item counts as never cached, so the next IsValid call passes over it.
        InclSpouseYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If MaritalStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.MaritalStatus.CacheExists(MaritalStatusIDComboBox_CACHEITEM.CacheItemID) OrElse
        MaritalStatusIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        MaritalStatusIDComboBox_CACHEITEM = Nothing
        ' The check stops at the first failure, so with both MaritalStatus and VisaType expired
        ' only the MaritalStatus item is cleared now; VisaType is caught on a later call.
        Return False
      End If
      If SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseDeductionIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.SpouseDeduction.CacheExists(SpouseDeductionIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseDeductionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseDeductionIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseGreenCardYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseGreenCardYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseGreenCardYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseGreenCardYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseLivedUSYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseLivedUSYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseLivedUSYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseLivedUSYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The LivedWith data layer is checked here, not YNAnswer, because this combo's item is tied
      ' to that class.
      If SpouseLivedWithIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.LivedWith.CacheExists(SpouseLivedWithIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseLivedWithIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseLivedWithIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseNationalityCountry1IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(SpouseNationalityCountry1IDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseNationalityCountry1IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseNationalityCountry1IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseNationalityCountry2IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(SpouseNationalityCountry2IDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseNationalityCountry2IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseNationalityCountry2IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseNationalityCountry3IDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Country.CacheExists(SpouseNationalityCountry3IDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseNationalityCountry3IDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseNationalityCountry3IDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If SpouseNationalityTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.NationalityType.CacheExists(SpouseNationalityTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseNationalityTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseNationalityTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' The last check; its item is only reached when every item above has passed.
      If SpouseVisaTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.VisaType.CacheExists(SpouseVisaTypeIDComboBox_CACHEITEM.CacheItemID) OrElse
        SpouseVisaTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseVisaTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      ' True only when the main item exists and is current and each combo item is either Nothing
      ' or still cached and unexpired.
      Return True
    End Function

  End Module

End Namespace
