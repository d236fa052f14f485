' Empties the in-memory cache lists of the data-layer families tied to tax dependents. These are
' the dependent, dependent-expense and dependent-provider families with their CodeGen, List and
' SimpleList variants, plus the tax-return screens, reports and consents and TopData_TaxReturn.
' There are two shared subs, one for saves and one for deletes. Neither takes arguments, and each
' clears whole lists rather than the entries of one record, so every cached result in those
' families is dropped for all users at once. The class holds no state of its own, and neither sub
' depends on the other having been called first.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxDependent

''' <summary>
''' Both subs clear the same caches in the same order. A new family linked to tax dependents must
''' therefore be added to each sub, or saves and deletes will stop expiring the same data.
''' </summary>
Public Class CacheExpiry


#Region "ExpireSaveRelatedCache"

  ''' <summary>
  ''' Each Clear removes every cached item in that family, whichever record was saved, because no
  ''' key is passed in to narrow it. In TaxDependent_CodeGen.API.Get an empty CacheItemList means no
  ''' item can match. So for a call such as Get(TaxReturnID:=5) the fresh item's MasterData stays
  ''' Nothing, and usp_GetTaxDependent_CodeGen is run and cached again. That first read after a save
  ''' always costs a database round trip.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    'Expire related secondary data cache
    'TaxDependent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
    'TaxDependent_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
    'TaxDependent_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
    'TaxDependent_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
    'TaxDependentExpense
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
    'TaxDependentExpense_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
    'TaxDependentExpense_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
    'TaxDependentExpense_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
    'TaxDependentProvider
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
    'TaxDependentProvider_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
    'TaxDependentProvider_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
    'TaxDependentProvider_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
    'TaxReturn
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
    'TaxReturn_DataSubmissionReport
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
    'TaxReturn_DataSubmissionReportRequired
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
    'TaxReturn_Dependent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
    'TaxReturn_DependentExpense
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
    'TaxReturn_FrontloadChecklistReport
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
    'TaxReturn_IRSConsent1
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
    'TaxReturn_IRSConsent2
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
    'TaxReturn_QuestionScreen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
    'TaxReturn_QuestionScreenCount
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
    'TaxReturn_QuestionSet
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
    'TaxReturn_ReadyToSendToCCH
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
    'TaxReturn_TermsConsent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
    'TaxReturn_ValidQuestionSet
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
    'TaxReturn_WinScreenList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
    'TopData_TaxReturn
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

  End Sub

#End Region


#Region "ExpireDeleteRelatedCache"

  ''' <summary>
  ''' The body matches ExpireSaveRelatedCache line for line, so a delete currently expires exactly
  ''' the caches a save does, and this sub reloads nothing itself.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()

    'When  a record is soft deleted from the primary table, the record goes off limits for all users, not just some that have the same clientid. So we need to get rid of the cache for all concurrent users.

    'These secondary caches are linked to all records, so kill them all.
    'TaxDependent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
    'TaxDependent_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
    'TaxDependent_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
    'TaxDependent_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
    'TaxDependentExpense
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
    'TaxDependentExpense_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
    'TaxDependentExpense_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
    'TaxDependentExpense_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
    'TaxDependentProvider
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
    'TaxDependentProvider_CodeGen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
    'TaxDependentProvider_List
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
    'TaxDependentProvider_SimpleList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
    'TaxReturn
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
    'TaxReturn_DataSubmissionReport
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
    'TaxReturn_DataSubmissionReportRequired
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
    'TaxReturn_Dependent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
    'TaxReturn_DependentExpense
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
    'TaxReturn_FrontloadChecklistReport
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
    'TaxReturn_IRSConsent1
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
    'TaxReturn_IRSConsent2
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
    'TaxReturn_QuestionScreen
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
    'TaxReturn_QuestionScreenCount
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
    'TaxReturn_QuestionSet
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
    'TaxReturn_ReadyToSendToCCH
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
    'TaxReturn_TermsConsent
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
    'TaxReturn_ValidQuestionSet
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
    'TaxReturn_WinScreenList
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
    'TopData_TaxReturn
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

  End Sub

#End Region

End Class

End Namespace
