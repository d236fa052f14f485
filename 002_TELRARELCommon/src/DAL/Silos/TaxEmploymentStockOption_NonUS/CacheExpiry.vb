Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxEmploymentStockOption_NonUS

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears every listed cache, so the next Get on each one reloads from the database instead
        ''' of serving rows that were read before the save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            '// This is probably never going to occur in Prod code
            '// but if you are realising an EF CORE: Save Changes 
            '// within a DAL or Biz function then we need to Dump 
            '// ALL expiry caches available throughout EF CORE layer
            '// so that the user and others can immediately see these Changes reflected in the results. 

            '// IMPORTANT: Clear requires code to user a SAFE thread for 
            '// this type of call 

            RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
            ' A list left out of these calls keeps serving its pre-save rows until its entries
            ' expire.
            RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
