' Keeps module-wide cache handles for the editor: one for the main record and one for each combo
' box's list. IsValid reports whether all of them are still usable and drops any entry found
' stale.
Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxSelfEmploymentExpense_US.Editor
Module SCREENDATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

    Public Property ExpenseTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxSelfEmploymentIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' A missing main entry fails at once, while combo-box entries that are Nothing are skipped. A
    ''' stale entry is cleared before returning False, and the checks stop at the first failure. An
    ''' expiry equal to DateTime.Now counts as expired because the test is &lt;=.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not(DataLayer.TaxSelfEmploymentExpense.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        If Not(ExpenseTypeIDComboBox_CACHEITEM Is Nothing) Then
            If Not(DataLayer.ExpenseType.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID)) Or ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ExpenseTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not(TaxSelfEmploymentIDComboBox_CACHEITEM Is Nothing) Then
            If Not(DataLayer.TaxSelfEmployment_USSimpleList.CacheExists(TaxSelfEmploymentIDComboBox_CACHEITEM.CacheItemID)) Or TaxSelfEmploymentIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If


        Return True
    End Function
End Module
End Namespace
