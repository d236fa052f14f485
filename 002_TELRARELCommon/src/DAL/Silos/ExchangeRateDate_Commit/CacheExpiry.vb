' Empties the in-memory caches of the data-layer silos that depend on exchange rate dates, so that
' data read before a commit is not served afterwards. Commit API.Execute calls this in its Finally
' block, after every commit attempt, successful or not. Each silo is reached through the shared
' Helpers.RENNONOR.DataLayer object, and its CacheItemList is cleared. For a silo whose Get
' follows the pattern in ExchangeRateDate_Import, an empty list means its next Get finds no item
' with MasterData and reads the database again.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExchangeRateDate_Commit
Public Class CacheExpiry

    ''' <summary>
    ''' Shared so that it can be called without an instance. It touches only DataLayer state, so a
    ''' silo added to this list must also be exposed on DataLayer.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' The exchange rate date cache itself is cleared first, followed by the capital gain and
        ' property caches that use its rates.
        Helpers.RENNONOR.DataLayer.ExchangeRateDate.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
        ' Stock option list caches, covering both the US and the non-US variants and their simple
        ' lists.
        Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
        ' Gift caches, covering the from-corporation, from-person and to-person lists.
        Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
        ' Property, property expense and property improvement caches.
        Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
        ' Tax return caches, including question screens and question sets, which are also cleared
        ' here.
        Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

    End Sub

End Class
End Namespace
