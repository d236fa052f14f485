Namespace TaxFBAR.Editor
Partial Public Class BusinessLogic


#Region "'Main' Enablement Functions"


	''' <summary>
	''' Returns False at the first missing required value, so a later gap is not reached once an
	''' earlier one fails; the result says only whether all required values are present.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		' The With block evaluates _cfg.Fields once, and every dotted member below reads from that
		' one object; returning from inside the With is allowed and ends the function at once.
		' Only presence is tested and nothing is written, so reordering the checks changes how far
		' the method reads, not the Boolean it returns. The combos that GetState reads for
		' pension, SIP, tax-preferred savings and the year-end Yes/No answers are not read here,
		' so a record can be valid with all of them unselected. Example: BranchAddressID set and
		' TaxReturnID empty gives False before any combo or text box is read.
		With _cfg.Fields
			' BranchAddressID and TaxReturnID are checked as values on Fields, not as combo
			' selections; without both the record is never valid whatever the user enters.
			If Not .BranchAddressID.HasValue Then Return False
			' HasValue shows both IDs are nullable values, and only presence counts, so any stored
			' number passes, zero included. Together with BranchAddressID this gate runs ahead of
			' every control check, so a record missing either ID returns False even when every
			' visible control on the screen is filled in.
			If Not .TaxReturnID.HasValue Then Return False


			' For each combo a selection must exist; which item is chosen is not checked here.
			If Not .AccountCurrencyIDComboBox.SelectedValue.HasValue Then Return False
			' The ownership type must be selected for every record. GetState reads its
			' joint-account and signature-authority flags from this combo's selected row, but the
			' conditional checks further down test the IsJointAccountWithOthers and
			' IsSignatureAuthority values on Fields instead; this method reads only those values,
			' never the row. The currency selection is required too, yet GetState does not read
			' it, so the currency chosen affects validity alone.
			If Not .AccountOwnershipTypeIDComboBox.SelectedValue.HasValue Then Return False
			' Text values are tested only for Nothing; this check does not reject an empty or
			' blank string.
			If .AccountRefTextBox.Value Is Nothing Then Return False
			' Bank name follows the same presence rule as the account reference: no length, format
			' or content is checked here, only that Value refers to something. Along with currency
			' and the account reference, it is required whatever account type, country or
			' ownership is chosen, so a record cannot become valid without it.
			If .BankNameTextBox.Value Is Nothing Then Return False
			' Country needs only a selection. GetState reads the Canada, UK and UK-or-Canada flags
			' from this same row to decide which country-specific parts apply, but validity does
			' not depend on which country is picked: a country whose row has all three flags False
			' passes here exactly as the UK does. GetState checks HasValue before reading
			' SelectedDataRow, so an empty country is handled there without touching the row,
			' while here that same empty selection makes the record invalid.
			If Not .CountryIDComboBox.SelectedValue.HasValue Then Return False
			' The relationship and holder text are required only when IsJointAccountWithOthers is
			' True; otherwise they may stay empty.
			If .IsJointAccountWithOthers AndAlso .JointAccountHolderRelationshipTextTextBox.Value Is Nothing Then Return False
			' Both joint-account texts hang on IsJointAccountWithOthers, and AndAlso
			' short-circuits, so when that value is False neither text box's Value is read and the
			' record can be valid with both Nothing. Example: joint True, relationship text
			' filled, holder text Nothing gives False here; joint False with both texts Nothing
			' falls through to the signature-authority checks.
			If .IsJointAccountWithOthers AndAlso .JointAccountHolderTextTextBox.Value Is Nothing Then Return False
			' The five signature-authority details, including the reference type combo, are
			' required only when IsSignatureAuthority is True.
			If .IsSignatureAuthority AndAlso .SignatureAuthorityFirstNameTextBox.Value Is Nothing Then Return False
			' Each of the five authority checks repeats the IsSignatureAuthority test in its own
			' If, so each short-circuits on its own and adding or removing one does not affect the
			' others. First name and name are separate required values, and having one does not
			' satisfy the other. Example: authority True, first name set, name Nothing gives False
			' here.
			If .IsSignatureAuthority AndAlso .SignatureAuthorityNameTextBox.Value Is Nothing Then Return False
			' The reference text and the reference type combo that follows are each required when
			' authority applies, so a reference with no type, or a type with no reference, still
			' fails. Only Nothing is rejected, so the text is not compared with the chosen type in
			' any way.
			If .IsSignatureAuthority AndAlso .SignatureAuthorityRefTextBox.Value Is Nothing Then Return False
			' Not binds to the HasValue expression alone, so this reads as "authority applies and
			' no reference type is chosen". Unlike its four neighbours it tests a selection rather
			' than text, so an authority record with every text filled still fails until a
			' reference type is picked.
			If .IsSignatureAuthority AndAlso Not .SignatureAuthorityRefTypeIDComboBox.SelectedValue.HasValue Then Return False
			' This is the last authority check. When IsSignatureAuthority is False, all five pass
			' without reading their controls, so leftover or empty authority details never block
			' validity. Example: authority False with all five empty continues to the TSJ type
			' check; authority True with only the relationship text missing returns False here.
			If .IsSignatureAuthority AndAlso .SignatureAuthorityRelationshipTextTextBox.Value Is Nothing Then Return False
			' The TSJ type is required for every record, whatever the joint and authority values,
			' and GetState does not read this combo, so its selection affects validity only. It
			' runs after the conditional groups, so a record missing both the signature name and
			' the TSJ type stops at the signature check first; the returned False is the same
			' either way.
			If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then Return False
			' The full branch address text is required separately from BranchAddressID, so both
			' must be set.
			If .BranchFullAddressTextBox.Value Is Nothing Then Return False

			' The account type must be chosen, because GetState also reads most of its flags from
			' this selection.
			If Not (.FBARAccountTypeIDComboBox.SelectedValue.HasValue) Then Return False

		End With

		' Reached only when every required value above is present.
		Return True
	End Function


	''' <summary>
	''' Builds a fresh snapshot of which parts of the screen apply, from the current combo
	''' selections and field flags; it reads controls only and changes nothing.
	''' </summary>
	Protected Function GetState() As State
		' The local name keeps the long State argument list readable; it refers to the same Fields
		' object, not a copy.
		Dim f = _cfg.Fields
		' Arguments are positional, so their order must match the State constructor exactly;
		' swapping two Booleans still compiles but wires each flag to the wrong part of the
		' screen.
		Return New State(
			Not f.AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
			(Not f.AccountIncludesSharesYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.AccountIncludesSharesYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)) AndAlso
				(Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISISA), True)),
			Not f.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.AccountOwnershipTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.AccountOwnershipType.Fields.ISJOINTACCOUNTWITHOTHERS), True),
			Not f.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.AccountOwnershipTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.AccountOwnershipType.Fields.ISSIGNATUREAUTHORITY), True),
			Not f.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.AccountOwnershipTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.AccountOwnershipType.Fields.ISSIGNATUREAUTHORITY), True),
			Not f.TaxFBARID.HasValue,
			Not f.ClosedThisYearYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.ClosedThisYearYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
			Not f.CountryIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISCANADA), True),
			Not f.CountryIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISUK), True),
			Not f.CountryIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISUKORCANADA), True),
			f.TaxFBARID.HasValue,
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.HASSHARES), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.HASSIPCRITERIA), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISBANK), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISLIFEINSURANCE), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISOTHER), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISEMPLOYERPENSION), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISSIP), True),
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISTPSA), True),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISEMPLOYERPENSION), True)) AndAlso
				(Not f.CountryIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISUK), True)) AndAlso
				(Not f.PensionContributionTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.PensionContributionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.PensionContributionType.Fields.ISNOTMORETHANEMPLOYER), True)),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISEMPLOYERPENSION), True)) AndAlso
				(Not f.PensionTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.PensionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.PensionType.Fields.ISDEFINEDCONTRIBUTION), True)),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISEMPLOYERPENSION), True)) AndAlso
				(Not f.SIPCriteriaYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.SIPCriteriaYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True)),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISEMPLOYERPENSION), True)) AndAlso
				(Not f.UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True)) AndAlso
				(f.CountryIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISUK), True)),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISSIP), True)) AndAlso
				(f.CountryIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Country.Fields.ISCANADA), True)) AndAlso
				(Not f.SIPTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.SIPTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.SIPType.Fields.ISOTHER), True)),
			(f.FBARAccountTypeIDComboBox.SelectedValue.HasValue AndAlso
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISSIP), True)) AndAlso
				(Not f.SIPCriteriaYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.SIPCriteriaYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True)),
			(Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.FBARAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.FBARAccountType.Fields.ISTPSA), True)) AndAlso
				(Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISISA), True)) AndAlso
				(Not f.UKCashISAYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.UKCashISAYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True)),
			Not f.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue,
			Not f.FBARAccountTypeIDComboBox.SelectedValue.HasValue,
			TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.HasProformaData, True),
			TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.InclSpouse_IsNo, True),
			Not f.OpenedThisYearYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.OpenedThisYearYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
			Not f.OtherAccountMedicalYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.OtherAccountMedicalYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
			Not f.PensionContributionTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.PensionContributionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.PensionContributionType.Fields.ISMORETHANEMPLOYER), True),
			Not f.PensionTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.PensionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.PensionType.Fields.ISDEFINEDCONTRIBUTION), True),
			(Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISISA), True)) AndAlso
				(Not f.UKCashISAYNAnswerIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.UKCashISAYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True)),
			Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISISA), True),
			Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISOTHER), True),
			Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISRESP), True),
			Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISTFSA), True),
			Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISRESP), True),
			(Not f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue.HasValue OrElse
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.TaxPreferredSavingsAccountTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxPreferredSavingsAccountType.Fields.ISTFSA), True)) AndAlso
				(Not f.CanadianTFSATypeIDComboBox.SelectedValue.HasValue OrElse
				Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(f.CanadianTFSATypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.CanadianTFSAType.Fields.ISANNUITYCONTRACT), True))
		)
	End Function


#End Region


End Class
End Namespace
