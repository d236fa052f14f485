Imports TELRAREL.Common

Namespace TaxCapitalGainProperty.Editor
    ''' <summary>
    ''' Module members are shared, so every open editor of this screen reads and clears the same
    ''' cache entries.
    ''' </summary>
    Module SCREENDATA

    ''' <summary>
    ''' Main cache entry for the screen's own data. IsValid checks its CacheItemID with the
    ''' TaxCapitalGainProperty data layer and checks its ExpiryDateTime, and nothing can make
    ''' IsValid return True while it is Nothing.
    ''' </summary>
    Public Property CacheItem() As DAL.Framework.CacheItem = Nothing
    ''' <summary>
    ''' Each combo-box entry below is checked against its own lookup data layer. The two currency
    ''' entries use Currency, the six yes/no entries use YNAnswer, and TSJType uses its own layer.
    ''' Leaving an entry as Nothing takes it out of the check.
    ''' </summary>
    Public Property CurrencyIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property EverRentedYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property HomeExclusionYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property OtherSaleYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property PrimaryResidenceYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property PropertyImprovementYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property SettlementCurrencyIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property SettlementYNAnswerIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing
    Public Property TSJTypeIDComboBox_CACHEITEM() As DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' Returns False at the first missing or expired entry and clears only that one. Entries later
    ''' in the chain wait for a later call. A combo-box entry that is Nothing is skipped, but a
    ''' Nothing main CacheItem makes the result False.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' The main entry is tested first. While it is Nothing, or is being cleared, no combo-box
        ' entry is inspected or cleared.
        If CacheItem Is Nothing Then
            IsValid = False
        ElseIf Not Helpers.RENNONOR.Datalayer.TaxCapitalGainProperty.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now() Then
            ' Cleared so later calls return False from the Nothing check above.
            CacheItem = Nothing
            ' Because ExpiryDateTime is compared with <=, an entry whose expiry equals the current
            ' time already counts as expired.
            IsValid = False
        ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ' A cleared combo-box entry is Nothing on the next call, so it is skipped rather than
            ' failing again. For example, if the Currency and TSJType entries are both expired,
            ' the first call clears Currency and returns False. The second call clears TSJType and
            ' returns False, and the third returns True if the main entry still holds.
            CurrencyIDComboBox_CACHEITEM = Nothing
            ' With the plain Or, CacheExists is still called on an entry that has already expired.
            ' AndAlso only keeps the whole test from running when the entry is Nothing.
            IsValid = False
        ElseIf EverRentedYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(EverRentedYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or EverRentedYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            EverRentedYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf HomeExclusionYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(HomeExclusionYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or HomeExclusionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            HomeExclusionYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf OtherSaleYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(OtherSaleYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or OtherSaleYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            OtherSaleYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf PrimaryResidenceYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(PrimaryResidenceYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or PrimaryResidenceYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            PrimaryResidenceYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf PropertyImprovementYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(PropertyImprovementYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or PropertyImprovementYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            PropertyImprovementYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf SettlementCurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.Currency.CacheExists(SettlementCurrencyIDComboBox_CACHEITEM.CacheItemID) Or SettlementCurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ' The settlement currency is checked against the Currency layer, the same as
            ' CurrencyIDComboBox_CACHEITEM, but through its own entry and ID.
            SettlementCurrencyIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf SettlementYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(SettlementYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or SettlementYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            SettlementYNAnswerIDComboBox_CACHEITEM = Nothing
            IsValid = False
        ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ' This is the last entry in the chain, so it is checked only after every earlier entry
            ' has passed.
            TSJTypeIDComboBox_CACHEITEM = Nothing
            IsValid = False
        Else
            ' Reached only when the main entry exists and is unexpired, and every combo-box entry
            ' that is set has passed both its existence and expiry tests.
            IsValid = True
        End If

    End Function

End Module

End Namespace
