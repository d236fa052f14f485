' Keeps module-wide cache entries for the expense editor: the main record entry plus one entry for
' each of the three combo lists. IsValid confirms each stored entry still exists in its data-layer
' cache and has not expired. Because module members are shared, every caller in the assembly sees
' and clears the same entries.
Imports RalnoRo.WinForms
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxPropertyExpense.Editor
    Friend Module SCREENDATA


        Public Property CacheItem As CacheItem

        Public Property TaxPropertyIDComboBox_CACHEITEM As CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
        Public Property ExpenseTypeIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' The main entry is mandatory: Nothing returns False. The combo entries are optional:
        ''' Nothing is skipped. The first missing or expired entry is set to Nothing and False is
        ''' returned at once, leaving later entries unchecked. For example, a main entry whose
        ''' ExpiryDateTime was one minute ago is cleared and the function returns False. Or, not
        ''' OrElse, is used, so CacheExists runs even when the entry has expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not DataLayer.TaxPropertyExpense.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime < Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            If TaxPropertyIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.TaxProperty_SimpleList.CacheExists(TaxPropertyIDComboBox_CACHEITEM.CacheItemID) Or TaxPropertyIDComboBox_CACHEITEM.ExpiryDateTime < Date.Now Then
                    TaxPropertyIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime < Date.Now Then
                    CurrencyIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If ExpenseTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.ExpenseType_ByTaxProperty.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID) Or ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime < Date.Now Then
                    ExpenseTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True
        End Function
    End Module
End Namespace
