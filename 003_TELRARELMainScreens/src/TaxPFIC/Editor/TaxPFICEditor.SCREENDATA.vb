Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxPFIC.Editor
    ''' <summary>
    ''' Module members are shared, so this cache state is common to every open instance of the
    ''' editor.
    ''' </summary>
    Module SCREENDATA
        ''' <summary>
        ''' IsValid returns False whenever this is Nothing, so a True result requires this main
        ''' entry to be set, whatever the dropdown entries hold.
        ''' </summary>
        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' Of the fourteen dropdown entries below, eleven are checked against the YNAnswer cache.
        ''' CountryID, CurrencyID and TSJTypeID are each checked against their own type's cache.
        ''' </summary>
        Public Property AdditionalYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property CountryIDComboBox_CACHEITEM As CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
        Public Property FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property FirstYearFilingYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property FirstYearTradedYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property Form8621FiledYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property MarkToMarketYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property QEFYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property SoldYNAnswerIDComboBox_CACHEITEM As CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem
        Public Property UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when the main record is present, exists in the TaxPFIC cache and has
        ''' not expired, and every dropdown entry that is set passes the same checks against its own
        ''' cache. A dropdown entry left as Nothing is never checked and does not fail the result.
        ''' </summary>
        Public Function IsValid() As Boolean
            ' The main record is tested first, so no dropdown entry is examined or cleared while
            ' the main record is missing or stale.
            If CacheItem Is Nothing Then
                ' Because of this early return, the Nothing check is also what makes the
                ' CacheItemID and ExpiryDateTime reads in the next branch safe.
                Return False
            ElseIf Not RENNONOR.DataLayer.TaxPFIC.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Once cleared, every later call fails at the Nothing check above until a new
                ' CacheItem is assigned.
                CacheItem = Nothing
                ' Leaving here means every dropdown entry is left untouched in this call, even
                ' stale ones. The comparison is <=, so an entry whose ExpiryDateTime equals
                ' Date.Now already counts as expired.
                Return False
            ElseIf Not AdditionalYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(AdditionalYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or AdditionalYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' Only the first stale entry found is cleared before returning False. Later
                ' entries stay as they are until a later call reaches them.
                AdditionalYNAnswerIDComboBox_CACHEITEM = Nothing
                ' AndAlso is what keeps a Nothing entry from being dereferenced. The inner Or
                ' evaluates both operands, so CacheExists is still called for an entry that has
                ' already expired.
                Return False
            ElseIf Not CountryIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) _
                Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' Country entries are checked against the Country cache rather than YNAnswer.
                CountryIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not CurrencyIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) _
                Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' Currency entries are checked against the Currency cache rather than YNAnswer.
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' The branches run in property declaration order, which decides which stale entry
                ' is cleared first. For example, if both this entry and the Country entry are
                ' stale, this call clears only Country.
                FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not FirstYearFilingYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(FirstYearFilingYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or FirstYearFilingYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FirstYearFilingYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not FirstYearTradedYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(FirstYearTradedYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or FirstYearTradedYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                FirstYearTradedYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not Form8621FiledYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(Form8621FiledYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or Form8621FiledYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                Form8621FiledYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not MarkToMarketYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(MarkToMarketYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or MarkToMarketYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                MarkToMarketYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not QEFYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(QEFYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or QEFYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                QEFYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not SoldYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(SoldYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or SoldYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SoldYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not TSJTypeIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) _
                Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' TSJType entries are checked against the TSJType cache, the last non-YNAnswer
                ' case.
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso _
                (Not RENNONOR.DataLayer.YNAnswer.CacheExists(UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                Or UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' This is the final branch. A stale entry here is only reached once every earlier
                ' entry is either valid or Nothing.
                UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' Cleared entries are skipped on later calls, so repeated calls converge. For example,
            ' with the main record valid and two stale dropdown entries, the first two calls each
            ' clear one and return False. The third call then returns True, with those two
            ' dropdowns left without a cache entry.
            Return True
        End Function
    End Module

    ''' <summary>
    ''' Holds the two optional IDs handed to the editor when it is spawned. Setting either ID
    ''' through its property also raises HasSpawnCallValue.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Neither ID setter changes HasVisibleFilterSpawnCallValue; it stays False unless a caller
        ''' sets it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' This is a plain auto-property with no setter logic, so only an explicit assignment
        ''' changes it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        ''' <summary>
        ''' Nothing here means the ID was not supplied. Assigning the field directly bypasses the
        ''' setter and so never raises HasSpawnCallValue.
        ''' </summary>
        Private _TaxPFICID As Integer? = Nothing
        ''' <summary>
        ''' On a fresh instance, TaxPFICID = 5 stores 5 and raises HasSpawnCallValue to True.
        ''' TaxPFICID = Nothing stores Nothing and leaves the flag False.
        ''' </summary>
        Public Property TaxPFICID As Integer?
            Get
                Return Me._TaxPFICID
            End Get
            Set(value As Integer?)
                ' HasSpawnCallValue only ever goes from False to True here. Assigning Nothing
                ' afterwards stores Nothing but leaves the flag True.
                Me._TaxPFICID = value
                ' HasValue decides the flag, so any non-Nothing value raises it, including 0 or a
                ' negative number.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the TaxPFICID field. Writing here directly does not touch
        ''' HasSpawnCallValue.
        ''' </summary>
        Private _TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' The two IDs are independent: setting one neither clears nor checks the other, so both
        ''' can hold values at once.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Get
                Return Me._TaxReturnID
            End Get
            Set(value As Integer?)
                ' A TaxReturnID alone also sets HasSpawnCallValue, so the flag does not show which
                ' of the two IDs was supplied.
                Me._TaxReturnID = value
                ' As with TaxPFICID, any non-Nothing value, including 0, raises the shared flag.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class
End Namespace
