Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.ExchangeRateDate
  ''' <summary>
  ''' Clears the in-memory query caches that may hold data changed by a save or delete in this silo,
  ''' so the next read goes back to the source.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>Expire all caches that are dependent on save</summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' Clearing is not limited to exchange-rate dates. A save here also discards cached capital
      ' gain, stock option, gift, property and tax return results. If any Clear throws, the caches
      ' listed after it keep their stale entries.
      DataLayer.ExchangeRateDate.CacheItemList.Clear()
      ' Each capital gain cache is cleared in all four forms (record, code lookup, list, simple
      ' list), so no list or lookup view can still serve a row after the record cache has dropped
      ' it.
      DataLayer.TaxCapitalGain.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
      ' Capital gains tied to a property follow the same four-form pattern, cleared apart from the
      ' plain capital gain caches above.
      DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
      ' Property improvements under a capital gain have only three caches here, with no code
      ' lookup form, unlike the groups around them.
      DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
      DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
      ' Stock option results are split into US and non-US lists, each with a simple form. All four
      ' are cleared along with the record cache, so neither side keeps rows the other has dropped.
      DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
      ' Gift caches cover gifts from corporations, from persons and to persons, each as a full and
      ' a simple list, plus two code lookups. Every one of them is cleared, whichever direction of
      ' gift the saved rate could touch.
      DataLayer.TaxGift.CacheItemList.Clear()
      DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
      DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
      DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
      DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
      DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
      ' Tax property caches are cleared next, and the expense and improvement caches that hang off
      ' a property follow them.
      DataLayer.TaxProperty.CacheItemList.Clear()
      DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      ' Property expenses have a single full-list cache and no record or simple form.
      DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
      ' Tax return caches come last in the body. They include a screen count cache that is cleared
      ' beside the screen cache it counts, so a fresh read cannot pair a new screen list with an
      ' old count.
      DataLayer.TaxReturn_Gift.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      ' The win screen list is the final tax return cache before the top-level entry below.
      DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      ' TopData_TaxReturn is cleared last. When adding a dependent cache, add it to this list and
      ' to the delete list so both stay identical.
      DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    End Sub
    
    ''' <summary>Expire all caches that are dependent on delete</summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      ' Delete clears the same 42 caches as save, in the same order, with no exchange-rate-date
      ' cache left out. The same rule applies here: if one Clear throws, the caches after it stay
      ' filled.
      DataLayer.ExchangeRateDate.CacheItemList.Clear()
      DataLayer.TaxCapitalGain.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
      DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
      DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
      DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
      DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift.CacheItemList.Clear()
      DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
      DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
      DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
      DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
      DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
      DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
      DataLayer.TaxProperty.CacheItemList.Clear()
      DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      ' Property expenses are cleared here, as in the save path, even though the deleted row is an
      ' exchange rate date.
      DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
      DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
      DataLayer.TaxReturn_Gift.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      ' TopData_TaxReturn is cleared last here, as in the save path, so both methods finish on the
      ' same entry.
      DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
