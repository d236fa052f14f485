' Empties every cached result list that a saved US state tax payment can make stale. This covers
' the other tax payment views, the tax return views and reports, the top-level tax return data and
' the TSJType usage counts. The save routine calls it after each attempt, so later reads go back
' to the database.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxPayment_USState

Public Class CacheExpiry
  ''' <summary>
  ''' The call has no arguments and clears everything listed here, not just entries for one payment
  ''' or one client.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    ' The single-payment cache is cleared as well; the change log re-reads the saved row through
    ' it.
    RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
    ' Tax return data is cleared as well, since its reports and tax-paid views draw on payment
    ' rows.
    RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    ' Cleared because a payment can reference a TSJType, which can change its usage counts.
    RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
  End Sub

End Class

End Namespace
