' Holds the cached data behind the self-employment screen and decides whether that cache can still
' be reused. The module keeps one main cache item plus one optional cache item per combo box list.
' IsValid checks them in a fixed order, clears the first stale reference it finds and returns
' False. SpawnParameters carries the optional IDs passed when the screen is opened, and giving
' either ID a value marks the parameters as carrying a spawn call value.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework

Namespace TaxSelfEmployment_NonUS.Editor

''' <summary>
''' Screen specific data, that supports the main screen. 
''' </summary>
''' <remarks></remarks>
Friend Module SCREENDATA

    ''' <summary>
    ''' The cache item of the TaxSelfEmployment data.
    ''' </summary>
    Public Property CacheItem As CacheItem

#Region "Object Data"

    ''' <summary>
    ''' Gets the list of BusinessActivityArea objects.
    ''' </summary>
    Public Property BusinessActivityAreaIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of Currency objects.
    ''' </summary>
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of YNAnswer objects.
    ''' </summary>
    Public Property ExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of YNAnswer objects.
    ''' </summary>
    Public Property LocalTaxYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of TSJType objects.
    ''' </summary>
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of YNAnswer objects.
    ''' </summary>
    Public Property UsedHomeYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Gets the list of BusinessActivity objects.
    ''' </summary>
    Public Property BusinessActivityIDComboBox_CACHEITEM As CacheItem

#End Region

    ''' <summary>
    ''' Checks the main item first, then each list item in turn. An item is stale when the data
    ''' layer no longer reports its CacheItemID or when its ExpiryDateTime is at or before the
    ''' current time. The method stops at the first stale item, so later items are neither checked
    ''' nor cleared on that call.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' A missing main item means nothing is cached yet, so the data is invalid without further
        ' checks.
        If (CacheItem Is Nothing) Then
            Return False
        End If

        ' Clearing the reference makes the next call fail at the null check above. Because the
        ' comparison is <=, an item whose expiry equals DateTime.Now already counts as stale.
        If (Not (RENNONOR.DataLayer.TaxSelfEmployment.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now)) Then
            CacheItem = Nothing
            Return False
        End If

        ' A list item that was never set is skipped rather than treated as invalid, so the result
        ' depends only on lists that have been cached.
        If (Not (BusinessActivityAreaIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.BusinessActivityArea.CacheExists(BusinessActivityAreaIDComboBox_CACHEITEM.CacheItemID)) OrElse (BusinessActivityAreaIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                BusinessActivityAreaIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (CurrencyIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID)) OrElse (CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (ExpenseYNAnswerIDComboBox_CACHEITEM Is Nothing)) Then
            ' The three YNAnswer lists are checked against the same YNAnswer cache, each under its
            ' own CacheItemID, so one can be stale while the others are fresh.
            If (Not (RENNONOR.DataLayer.YNAnswer.CacheExists(ExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID)) OrElse (ExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                ExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (LocalTaxYNAnswerIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.YNAnswer.CacheExists(LocalTaxYNAnswerIDComboBox_CACHEITEM.CacheItemID)) OrElse (LocalTaxYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                LocalTaxYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (TSJTypeIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID)) OrElse (TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (UsedHomeYNAnswerIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.YNAnswer.CacheExists(UsedHomeYNAnswerIDComboBox_CACHEITEM.CacheItemID)) OrElse (UsedHomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                UsedHomeYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If (Not (BusinessActivityIDComboBox_CACHEITEM Is Nothing)) Then
            If (Not (RENNONOR.DataLayer.BusinessActivity.CacheExists(BusinessActivityIDComboBox_CACHEITEM.CacheItemID)) OrElse (BusinessActivityIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
                BusinessActivityIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when the main item is present and fresh and each list item is either unset
        ' or fresh.
        Return True

    End Function

End Module

''' <summary>
''' Provides an optional container of screen parameters, it also defines the 
'''  default screen parameters' values
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start False. Only giving one of the ID properties below a value raises
    ''' HasSpawnCallValue, and nothing in this class changes HasVisibleFilterSpawnCallValue after
    ''' construction.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer?
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Assigning Nothing stores the empty value but never sets the flag back to False, so
            ' an earlier value on either ID keeps HasSpawnCallValue True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _TaxSelfEmploymentID As Integer?
    Public Property TaxSelfEmploymentID As Integer?
        Get
            Return _TaxSelfEmploymentID
        End Get
        Set(value As Integer?)
            _TaxSelfEmploymentID = value
            ' The same rule applies as for TaxReturnID: either ID having a value is enough to mark
            ' a spawn call value.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
