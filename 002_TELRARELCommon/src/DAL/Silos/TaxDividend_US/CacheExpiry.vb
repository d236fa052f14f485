' Clears cached query results that a US tax dividend save can make stale. API.Save calls this
' after every save attempt, so later reads of dividend lists, tax return screens and question
' sets, and TSJ type usage, are fetched again.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxDividend_US
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the CacheItemList of fifteen DataLayer members in turn; the list of members is
        ''' fixed here and is not derived from what the save changed.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' called from the API.Save process
            RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
