Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn.Details
	''' <summary>
	''' The main CacheItem must be set for the screen to count as valid. A combo box entry left as
	''' Nothing is skipped by IsValid rather than treated as stale.
	''' </summary>
	Module SCREENDATA
		''' <summary>
		''' Module members are Shared, so this entry and every combo entry below hold one copy for
		''' the whole application. IsValid checks this entry's CacheItemID against the TaxReturn
		''' data layer cache, together with its expiry.
		''' </summary>
		Public Property CacheItem As CacheItem
		''' <summary>
		''' Checked against the ReviewStatus_FFEligibility cache. It is the first combo entry in
		''' IsValid's order, so a stale value here is found and cleared before any later combo entry
		''' is looked at.
		''' </summary>
		Public Property FFEligibilityReviewStatusIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the DBUser_SimpleList cache; no other entry uses that cache.
		''' </summary>
		Public Property FrontLoaderUIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the ReviewStatus cache, which is separate from the
		''' ReviewStatus_FFEligibility cache used by the entry above.
		''' </summary>
		Public Property FrontLoadReviewStatusIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' First of ten entries checked against the same YNAnswer cache, each by its own
		''' CacheItemID. If all ten are set and expire together, ten calls return False, clearing
		''' them one per call in check order. The eleventh call can then return True if nothing else
		''' has gone stale.
		''' </summary>
		Public Property CapitalGainYNAnswerIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the TaxCreditStatus cache.
		''' </summary>
		Public Property ChildTaxCreditStatusIDComboBox_CACHEITEM As CacheItem
		Public Property FBARYNAnswerIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the FilingStatus cache.
		''' </summary>
		Public Property FilingStatusIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the ForeignTaxStatus cache, which the spouse entry below also uses. This
		''' one comes earlier in IsValid's order.
		''' </summary>
		Public Property ForeignTaxStatusIDComboBox_CACHEITEM As CacheItem
		Public Property Form3520YNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property Form5471YNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property Form8621YNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property Form8858YNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property Form8865YNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property Form8938YNAnswerIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the FTCPaymentType cache.
		''' </summary>
		Public Property FTCPaymentTypeIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the ProjectType_SimpleList cache.
		''' </summary>
		Public Property ProjectTypeIDComboBox_CACHEITEM As CacheItem
		Public Property RentalPropertyYNAnswerIDComboBox_CACHEITEM As CacheItem
		''' <summary>
		''' Checked against the ResidenceStatus cache, shared with the spouse residence entry. This
		''' one is checked first.
		''' </summary>
		Public Property ResidenceStatusIDComboBox_CACHEITEM As CacheItem
		Public Property SelfEmploymentYNAnswerIDComboBox_CACHEITEM As CacheItem
		Public Property SpouseForeignTaxStatusIDComboBox_CACHEITEM As CacheItem
		Public Property SpouseResidenceStatusIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Returns False at the first stale entry and resets only that one. Later stale entries
		''' stay set until a following call reaches them, so callers that reload one list and call
		''' again may see False more than once.
		''' </summary>
		Public Function IsValid() As Boolean
			' With no main entry, no combo entry is checked or reset.
			If CacheItem Is Nothing Then Return False
			' Or evaluates both sides, so CacheExists is called even when the entry has already
			' expired. An expiry equal to now counts as stale.
			If Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				' Only the main entry is cleared; combo entries keep their values. Later calls
				' stop at the Nothing test above, so no combo entry is checked again until a new
				' main entry is assigned.
				CacheItem = Nothing
				Return False
			ElseIf FFEligibilityReviewStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ReviewStatus_FFEligibility.CacheExists(FFEligibilityReviewStatusIDComboBox_CACHEITEM.CacheItemID) = False Or FFEligibilityReviewStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Clearing the stale entry makes the next call skip it through the IsNot Nothing
				' test and go on to the next branch. The ElseIf order decides which of several
				' stale entries is found first.
				FFEligibilityReviewStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf FrontLoaderUIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(FrontLoaderUIDComboBox_CACHEITEM.CacheItemID) = False Or FrontLoaderUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				FrontLoaderUIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf FrontLoadReviewStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ReviewStatus.CacheExists(FrontLoadReviewStatusIDComboBox_CACHEITEM.CacheItemID) = False Or FrontLoadReviewStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				FrontLoadReviewStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf CapitalGainYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(CapitalGainYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or CapitalGainYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' As with the main entry, the Or inside the parentheses runs CacheExists even when
				' ExpiryDateTime has already passed. AndAlso only skips the whole test when the
				' entry is Nothing.
				CapitalGainYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf ChildTaxCreditStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.TaxCreditStatus.CacheExists(ChildTaxCreditStatusIDComboBox_CACHEITEM.CacheItemID) = False Or ChildTaxCreditStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ChildTaxCreditStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf FBARYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(FBARYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or FBARYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				FBARYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf FilingStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.FilingStatus.CacheExists(FilingStatusIDComboBox_CACHEITEM.CacheItemID) = False Or FilingStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Clearing an entry only drops the reference held here. Anything that reloads the
				' filing status list must assign a fresh entry, or the combo stays unchecked from
				' then on.
				FilingStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf ForeignTaxStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ForeignTaxStatus.CacheExists(ForeignTaxStatusIDComboBox_CACHEITEM.CacheItemID) = False Or ForeignTaxStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ForeignTaxStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form3520YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form3520YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form3520YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form3520YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form5471YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form5471YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form5471YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form5471YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form8621YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form8621YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form8621YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form8621YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form8858YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form8858YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form8858YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form8858YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form8865YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form8865YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form8865YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form8865YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf Form8938YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form8938YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or Form8938YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				Form8938YNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf FTCPaymentTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.FTCPaymentType.CacheExists(FTCPaymentTypeIDComboBox_CACHEITEM.CacheItemID) = False Or FTCPaymentTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Like every other branch, this one is reached only when the main entry and each
				' earlier combo entry are either current or Nothing.
				FTCPaymentTypeIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf ProjectTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeIDComboBox_CACHEITEM.CacheItemID) = False Or ProjectTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ProjectTypeIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf RentalPropertyYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(RentalPropertyYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or RentalPropertyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				RentalPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf ResidenceStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ResidenceStatus.CacheExists(ResidenceStatusIDComboBox_CACHEITEM.CacheItemID) = False Or ResidenceStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				ResidenceStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf SelfEmploymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(SelfEmploymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or SelfEmploymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Last of the ten YNAnswer entries in check order. When several of them are stale
				' at once, it is the last to be cleared.
				SelfEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf SpouseForeignTaxStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ForeignTaxStatus.CacheExists(SpouseForeignTaxStatusIDComboBox_CACHEITEM.CacheItemID) = False Or SpouseForeignTaxStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Shares the ForeignTaxStatus cache with the non-spouse entry but is tested and
				' cleared on its own. One can therefore be Nothing while the other stays set.
				SpouseForeignTaxStatusIDComboBox_CACHEITEM = Nothing
				Return False
			ElseIf SpouseResidenceStatusIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ResidenceStatus.CacheExists(SpouseResidenceStatusIDComboBox_CACHEITEM.CacheItemID) = False Or SpouseResidenceStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				' Final branch. Once every earlier entry is current or Nothing, clearing this one
				' lets the next call return True, provided nothing else has gone stale in the
				' meantime.
				SpouseResidenceStatusIDComboBox_CACHEITEM = Nothing
				' Every branch returns False right after clearing, so a single call never clears
				' more than one entry.
				Return False
			End If

			' Reached only when the main entry is current and every combo entry is either Nothing
			' or current.
			Return True
		End Function
	End Module
End Namespace
