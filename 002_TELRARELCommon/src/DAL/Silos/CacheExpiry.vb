' Empties the in-memory cache lists of the tax payment, tax return and related data silos reached
' through RENNONOR.DataLayer in one call. After the call, any rows those lists held before a save
' are no longer served from memory. For the silo shown here, the next Get finds no matching item
' and reloads from the database. The sub only clears; it reloads nothing itself.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos
Namespace TaxPayment_NonUS
	Public Class CacheExpiry
		''' <summary>
		''' Each Clear is independent of the others. A silo whose data a save changes needs its own
		''' line here; otherwise it keeps returning its old cached rows until they expire.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()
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
			RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
End Namespace
