' Two shared routines empty the same ten cached result sets kept under RENNONOR.DataLayer: the
' improvement row itself, its parent property, the improvement lists, and the tax-return question
' and screen caches that depend on improvement data. One routine is for use after a save and the
' other after a delete. They take no parameters, so every cached entry in each list is dropped,
' not only the entries for the changed record.
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCapitalGainPropertyImprovement
Public Class CacheExpiry

    ''' <summary>
    ''' Clears all ten caches so later reads go back to the database; if a new dependent cache is
    ''' added, it has to be listed here.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
    End Sub

    ''' <summary>
    ''' Holds exactly the same ten clears as the save routine, so the two lists must be edited
    ''' together to stay in step.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
    End Sub

End Class
End Namespace
