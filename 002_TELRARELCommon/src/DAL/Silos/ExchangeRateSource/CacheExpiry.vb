Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExchangeRateSource

    ''' <summary>
    ''' This class holds only Shared methods and keeps no state, so callers use it without creating
    ''' an instance.
    ''' </summary>
    Public Class CacheExpiry

#Region " Cascading Delete Cache Expiration"

        ''' <summary>
        ''' This list must stay identical to the one in ExpireDeleteRelatedCache. A cache added to
        ''' one method but not the other is cleared on save and left alone on delete, or the
        ''' reverse.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            '********************************************************************************
            'Clear the cache of this object type and related cache that should be cleared
            'when current object is updated
            '********************************************************************************

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate_ValidImport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_ValidImport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' This list must stay identical to the one in ExpireSaveRelatedCache. A cache that appears
        ''' in only one of the two lists is cleared after a save but kept after a delete, or the
        ''' other way round.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            '********************************************************************************
            'Clear the cache of this object type and related cache that should be cleared
            'when current object is deleted
            '********************************************************************************

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate_ValidImport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_ValidImport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()

            'Expire any cache related to this object 
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

        End Sub
#End Region

    End Class

End Namespace
