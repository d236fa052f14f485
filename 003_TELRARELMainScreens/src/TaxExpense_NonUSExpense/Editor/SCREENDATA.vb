Namespace TaxExpense_NonUSExpense.Editor

    ''' <summary>
    ''' RENNONOR DataScreen
    ''' </summary>
    Module SCREENDATA
    ''' <summary>
    ''' Global DataScreen CacheItem
    ''' </summary>
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Global CacheItem used with Data Share.
    ''' Pass-on the current Dataset Record set to other screens.
    ''' </summary>
    Public Property CurrencyIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Global CacheItem used with Data Share.
    ''' Pass-on the current Dataset Record set to other screens.
    ''' </summary>
    Public Property ExpenseTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Validate Global Cache Item
    ''' </summary>
    Public Function IsValid() As Boolean
        ' The main cache item is mandatory. Without it the screen data is never valid.
        If SCREENDATA.CacheItem Is Nothing Then Return False
        ' An item counts as expired when its expiry time equals or precedes now. Clearing it makes
        ' later calls fail at the check above.
        If (Not RENNONOR.DataLayer.TaxExpense.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now) Then
            SCREENDATA.CacheItem = Nothing
            Return False
        End If
        ' The combo caches are optional. Nothing passes, and only a present but stale item fails.
        If SCREENDATA.CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
            ' Checking stops at the first stale item. Items after it are neither examined nor
            ' cleared in that call.
            If (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) OrElse CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If (Not RENNONOR.DataLayer.ExpenseType.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID) OrElse ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

    End Module
End Namespace
