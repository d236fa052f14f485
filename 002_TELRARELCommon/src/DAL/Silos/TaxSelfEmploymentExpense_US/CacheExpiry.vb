' Clears the cached result lists of silos whose data can change when a self-employment expense is
' saved, discarding entries built before the save. ExpireSaveRelatedCache is called from the inner
' Finally of API.Save after each attempt that reaches the database step, whether it succeeded or
' not. It runs before any change-log read of the saved row. Each clear is independent of the
' others, so their order has no effect.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentExpense_US

''' <summary>
''' CACHE EXPIRY FOR API_TaxSelfEmploymentExpense_US
''' </summary>
''' <remarks>
''' THE METHODS IN THIS CLASS MUST BE MANUALLY CODED
''' </remarks>
Public Class CacheExpiry

#Region " Expiration Code "

  ''' <summary>
  ''' Used when the current silo creates a record in another data table
  ''' either as part of a first sequence create process or being the root element in a master/detail relationship
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub ExpireSaveRelatedCache()

    ' The list covers the parent self-employment business, vehicle and expense lists (US and
    ' non-US), tax return question screens and summary data; a new dependent silo needs its own
    ' line here.
    RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
    ' The silo's own base expense cache is cleared as well, before Save re-reads the new row for
    ' its change-log entry.
    RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

  End Sub

#End Region

End Class

End Namespace
