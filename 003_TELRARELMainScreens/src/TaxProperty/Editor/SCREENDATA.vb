' Tracks cached data for a tax property editor screen and checks whether that cached data is still
' usable. A shared module holds one cache item for the main record and one for each lookup combo
' box. IsValid checks each item against its data-layer cache and its expiry time. Any item that
' fails is set to Nothing and the method returns False. SpawnParameters carries the optional tax
' property and tax return IDs handed to the screen, and flags when either one is supplied.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework

Namespace TaxProperty.Editor

Friend Module SCREENDATA
    ''' <summary>
    ''' Cache item for the main record; IsValid treats Nothing here as invalid, unlike the combo box
    ''' items below.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
    Public Property EverRentedYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property PropertyExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property PropertyImprovementYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SharedOwnershipYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property TaxRelationshipIDComboBox_CACHEITEM As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem
    ''' <summary>
    ''' Checks items in declaration order and stops at the first failure, so later items are neither
    ''' checked nor cleared in that call. Returns True only when the main item is present and every
    ''' non-Nothing combo item is still cached and unexpired.
    ''' </summary>
    Function IsValid() As Boolean
        ' An expiry equal to Date.Now already counts as expired. The item is also rejected when
        ' TaxProperty no longer reports its CacheItemID.
        If CacheItem Is Nothing OrElse (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then CacheItem = Nothing : Return False
        ' Combo box items are optional: Nothing passes. A present item fails if its own lookup
        ' cache (Currency, YNAnswer, TaxRelationship or TSJType) lacks its ID or it has expired.
        If CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then CurrencyIDComboBox_CACHEITEM = Nothing : Return False
        If EverRentedYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(EverRentedYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or EverRentedYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then EverRentedYNAnswerIDComboBox_CACHEITEM = Nothing : Return False
        If PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM = Nothing : Return False
        If PropertyExpenseYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(PropertyExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or PropertyExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then PropertyExpenseYNAnswerIDComboBox_CACHEITEM = Nothing : Return False
        If PropertyImprovementYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(PropertyImprovementYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or PropertyImprovementYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then PropertyImprovementYNAnswerIDComboBox_CACHEITEM = Nothing : Return False
        If SharedOwnershipYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(SharedOwnershipYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or SharedOwnershipYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then SharedOwnershipYNAnswerIDComboBox_CACHEITEM = Nothing : Return False
        If TaxRelationshipIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TaxRelationship.CacheExists(TaxRelationshipIDComboBox_CACHEITEM.CacheItemID) Or TaxRelationshipIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then TaxRelationshipIDComboBox_CACHEITEM = Nothing : Return False
        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then TSJTypeIDComboBox_CACHEITEM = Nothing : Return False
        Return True
    End Function
End Module

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Set True by either ID setter when given a non-Nothing value.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxPropertyID As Integer? = Nothing
    Public Property TaxPropertyID As Integer?
        Get
            Return _TaxPropertyID
        End Get
        Set(value As Integer?)
            _TaxPropertyID = value
            ' Assigning Nothing stores the value but leaves HasSpawnCallValue as it was. For
            ' example, setting 5 and then Nothing keeps the flag True.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Same rule as TaxPropertyID, so either ID alone is enough to mark a spawn call value.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
