' Clears a fixed set of ten in-memory cache lists, all reached through RENNONOR.DataLayer. The set
' covers the TaxPropertyImprovement silos and the TaxReturn question-set, question-screen and
' screen-list silos. Callers invoke one of the two methods after writing TaxPropertyImprovement
' data. For the CodeGen silo, an emptied list makes its next Get find no entry and requery the
' stored procedure.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPropertyImprovement

    Public Class CacheExpiry

        ''' <summary>
        ''' Each Clear call empties one silo's CacheItemList. Any later Get for that silo starts
        ''' from an empty list instead of serving rows cached before the save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)

        End Sub
        ''' <summary>
        ''' Clears the same ten lists, in the same order, as ExpireSaveRelatedCache, so a delete
        ''' invalidates exactly what a save does.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
            DAL.Helpers.Extensions.Clear(RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)

        End Sub


    End Class

End Namespace
