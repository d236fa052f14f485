' Empties the CacheItemList of twelve RENNONOR.DataLayer caches, covering the TaxIRAContribution
' silos and several TaxReturn, TopData and TSJType lists. ExpireSaveRelatedCache and
' ExpireDeleteRelatedCache take no arguments and share no state. Each one clears every list in a
' fixed order, so either can be called at any time.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxIRAContribution
Public Class CacheExpiry

''' <summary>
''' Nothing is filtered by key. Every item in each list is removed, not only those for one record,
''' so the next read of any listed cache finds nothing to match.
''' </summary>
Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
    RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
End Sub

''' <summary>
''' Clears the same twelve lists in the same order as ExpireSaveRelatedCache. The two bodies are
''' separate, so a list added to one is not cleared by the other.
''' </summary>
Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
    RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
    RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
    RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
End Sub

End Class
End Namespace
