' Holds the cache handles for the editor's record data and for its three combo box lists, and
' IsValid checks whether they can still be used. Because they are module members, every editor
' instance in the process shares them. IsValid clears each handle it finds stale, so a later load
' knows that list must be fetched again.
Option Explicit On
Option Strict On
Option Compare Binary
Option Infer Off

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework

Namespace TaxSelfEmploymentExpense_NonUS.Editor
Friend Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property ExpenseTypeIDComboBox_CACHEITEM As CacheItem
    Public Property TaxSelfEmploymentIDComboBox_CACHEITEM As CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
        ' Only the record cache is mandatory: without it the result is False and nothing is
        ' cleared.
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not DataLayer.TaxSelfEmploymentExpense.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' A combo list that was never cached passes. The function returns at the first stale list,
        ' so if both expense type and currency are stale, one call clears only expense type and
        ' the next call clears currency.
        If ExpenseTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (
                Not DataLayer.ExpenseType.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID) Or
                ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ExpenseTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If TaxSelfEmploymentIDComboBox_CACHEITEM IsNot Nothing AndAlso (
                Not DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheExists(TaxSelfEmploymentIDComboBox_CACHEITEM.CacheItemID) Or
                TaxSelfEmploymentIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (
                Not DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or
                CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            CurrencyIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
