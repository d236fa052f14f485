' Holds the cache handles behind the tax FBAR editor's screen data and its lookup combo boxes, and
' decides whether they can still be used. The properties are set from outside this file, and
' IsValid checks them before reuse. IsValid checks the main handle first, then each combo handle
' in turn, and clears the first one it finds stale. Because a Module's members are shared, every
' instance of the screen sees the same handles.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxFBAR.Editor

Module SCREENDATA

#Region "Caching"

''' <summary>
''' Handle for the screen's main data. IsValid returns False while this is Nothing, so it must be
''' set before any combo handle counts.
''' </summary>
Public Property CacheItem As CacheItem = Nothing

''' <summary>
''' One handle per combo box. Nothing means that combo's list has no cache entry; IsValid skips it
''' instead of treating it as stale.
''' </summary>
Public Property AccountCurrencyIDComboBox_CACHEITEM As CacheItem = Nothing

''' <summary>
''' Several YNAnswer combos keep separate handles even though all are checked against the same
''' YNAnswer data layer, so each can expire and be cleared on its own.
''' </summary>
Public Property AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property AccountOwnershipTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property CanadianTFSATypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property ClosedThisYearYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property CountryIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property LifeInsuranceTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property OpenedThisYearYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property PensionContributionTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property PensionTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property SignatureAuthorityRefTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property SIPCriteriaYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property SIPTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property UKCashISAYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property FBARAccountTypeIDComboBox_CACHEITEM As CacheItem = Nothing

Public Property TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM As CacheItem = Nothing

#End Region

''' <summary>
''' Returns True only when the main handle is set and current and every combo handle that is set is
''' current; a combo handle left at Nothing does not make the result False. Checks run in
''' declaration order and stop at the first failure, clearing only that handle, so other stale
''' handles stay set until a later call reaches them. For example, if both the currency and country
''' handles have expired, the first call clears the currency handle and returns False, and the next
''' call clears the country handle.
''' </summary>
Public Function IsValid() As Boolean

' The main handle has not been set, so there is no cached screen data to check against.
If CacheItem Is Nothing Then
  Return False
End If

' A handle is stale when the data layer no longer reports its CacheItemID or its expiry time has
' been reached. Because the test is <=, an item expiring at 10:00:00 is already invalid when
' checked at 10:00:00. Or, unlike OrElse, evaluates both sides, so CacheExists is called even for
' an item that has already expired.
If RENNONOR.DataLayer.TaxFBAR.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
  ' Once cleared, later calls return False at the first check without asking the data layer, until
  ' the handle is set again.
  CacheItem = Nothing
  Return False
End If

' AndAlso keeps a handle left at Nothing from being dereferenced. The staleness test inside
' matches the main handle's, but it is asked of the data layer class for this combo's lookup.
If AccountCurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.Currency.CacheExists(AccountCurrencyIDComboBox_CACHEITEM.CacheItemID) = False Or AccountCurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  ' After being cleared, this handle counts as not cached, so a repeated IsValid call skips it and
  ' can return True even if the combo list was not reloaded.
  AccountCurrencyIDComboBox_CACHEITEM = Nothing
  Return False
End If

If AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If AccountOwnershipTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.AccountOwnershipType.CacheExists(AccountOwnershipTypeIDComboBox_CACHEITEM.CacheItemID) = False Or AccountOwnershipTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  AccountOwnershipTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If CanadianTFSATypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.CanadianTFSAType.CacheExists(CanadianTFSATypeIDComboBox_CACHEITEM.CacheItemID) = False Or CanadianTFSATypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  CanadianTFSATypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If ClosedThisYearYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(ClosedThisYearYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or ClosedThisYearYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  ClosedThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If CountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) = False Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  CountryIDComboBox_CACHEITEM = Nothing
  Return False
End If

If EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If LifeInsuranceTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.LifeInsuranceType.CacheExists(LifeInsuranceTypeIDComboBox_CACHEITEM.CacheItemID) = False Or LifeInsuranceTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  LifeInsuranceTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If OpenedThisYearYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(OpenedThisYearYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or OpenedThisYearYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  OpenedThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If PensionContributionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.PensionContributionType.CacheExists(PensionContributionTypeIDComboBox_CACHEITEM.CacheItemID) = False Or PensionContributionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  PensionContributionTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If PensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.PensionType.CacheExists(PensionTypeIDComboBox_CACHEITEM.CacheItemID) = False Or PensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  PensionTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If SignatureAuthorityRefTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.SignatureAuthorityRefType.CacheExists(SignatureAuthorityRefTypeIDComboBox_CACHEITEM.CacheItemID) = False Or SignatureAuthorityRefTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  SignatureAuthorityRefTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If SIPCriteriaYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(SIPCriteriaYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or SIPCriteriaYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  SIPCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If SIPTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.SIPType.CacheExists(SIPTypeIDComboBox_CACHEITEM.CacheItemID) = False Or SIPTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  SIPTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  TSJTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If UKCashISAYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(UKCashISAYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or UKCashISAYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  UKCashISAYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

If UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM = Nothing
  Return False
End If

' These last two checks are reached only when the main handle and every earlier combo handle have
' passed.
If FBARAccountTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.FBARAccountType.CacheExists(FBARAccountTypeIDComboBox_CACHEITEM.CacheItemID) = False Or FBARAccountTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  FBARAccountTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

If TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.TaxPreferredSavingsAccountType.CacheExists(TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.CacheItemID) = False Or TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
  TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM = Nothing
  Return False
End If

' Reached only when the main handle is current and no combo handle that is set failed; nothing is
' cleared on this path.
Return True
End Function

End Module

End Namespace
