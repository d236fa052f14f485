' Empties the in-memory result caches of the tax employer, tax return, tax trip and related data
' layers after a write, so that later reads cannot be served rows cached before the change. The
' class holds no state. Callers pick the save or the delete entry point, and both clear the same
' twenty-three caches in the same order.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxTrip

    Public Class CacheExpiry

#Region " Save Related Cache "

        ''' <summary>
        ''' Call after a save has completed. Clearing only drops cached results, so the next read
        ''' from each listed layer has nothing to reuse and must fetch again, while layers outside
        ''' this list keep what they hold.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

        End Sub

#End Region

#Region " Delete related Cache "

        ''' <summary>
        ''' Clears exactly the same caches as ExpireSaveRelatedCache, line for line. Adding a cache
        ''' to one list but not the other would let one kind of write leave that cache's old rows in
        ''' place.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

        End Sub

#End Region

    End Class

End Namespace
