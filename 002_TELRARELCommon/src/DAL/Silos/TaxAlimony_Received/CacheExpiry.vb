' Drops cached data that may depend on received-alimony rows, so later reads reload it from the
' database. API.Save calls it in its Finally block, so clearing happens whether the save succeeded
' or failed.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxAlimony_Received
    Public Class CacheExpiry
        ''' <summary>
        ''' Empties the CacheItemList of fifteen related silos, covering alimony lists, tax-return
        ''' question and screen data, top data and type usage.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
