Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle
    ''' <summary>
    ''' Clears every cache that can hold self-employment vehicle data, so the next read of each one
    ''' runs its stored procedure again.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Run after a save. Any cache left out here could still return rows from before the save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' The calls run one after another with no error handling, so if any Clear throws,
            ' every cache listed below it keeps its old entries and the exception passes to the
            ' caller.
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            ' Entries are in alphabetical order by class name, which makes it easy to check this
            ' list line by line against ExpireDeleteRelatedCache.
            RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            ' TaxSelfEmployment is cleared together with its _CodeGen, US, NonUS and simple-list
            ' variants, since each variant holds its own CacheItemList and any one left out keeps
            ' its old rows.
            RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
            ' The vehicle caches follow the same pattern as the self-employment group above, one
            ' base class plus _CodeGen, US, NonUS and simple-list variants.
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
            ' TopData_TaxReturn is last only because of the alphabetical order; a new cache goes
            ' in its alphabetical place in both methods.
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears the same list as ExpireSaveRelatedCache. Keep the two lists in step, or a cache
        ''' that is cleared after a save will still serve old rows after a delete.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' This path clears exactly the same twenty-one caches, in the same order, as the save
            ' path.
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            ' As in the save path, TaxSelfEmployment and all its variants are cleared, so no list
            ' view keeps rows from before the delete.
            RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
            ' The vehicle base class and each of its variants are cleared here too, matching the
            ' save path entry for entry.
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
            ' As in the save path, a Clear that throws earlier in this method stops the calls
            ' below it, including this one.
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
