' Clears the CacheItemList of tax expense lists and of related TaxReturn and TopData lists on
' RENNONOR.DataLayer, so results cached before a change are not served afterwards. Both shared
' subs call Clear on the same fifteen lists in the same order and keep no state of their own. For
' a list such as TaxExpense_FEIEExpenseSimpleList, Get queries the database again whenever no
' matching item remains in its CacheItemList.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxExpense
Public Class CacheExpiry

#Region " Events "

    ''' <summary>
    ''' Call after a tax expense is saved. Each list's Clear is called with no key, so the lists are
    ''' not cleared selectively for the saved expense.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Calls Clear on the same fifteen lists as ExpireSaveRelatedCache, as a separate entry point
    ''' for deletes. A list added to one sub is not cleared by the other unless it is added there
    ''' too.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
