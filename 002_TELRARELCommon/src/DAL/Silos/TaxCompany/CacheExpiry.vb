' Empties the in-memory cache lists for TaxCompany and eight related TaxCompany_List and
' TaxReturn_* result sets held on RENNONOR.DataLayer, so later lookups against them find no cached
' entry. Both subs clear the same nine lists in the same order, one after a save and one after a
' delete.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCompany

    Public Class CacheExpiry

        ''' <summary>
        ''' Clear drops every cached entry in each list, whatever its key, so all companies and tax
        ''' returns lose their cached copies, not just the one that was saved.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            'TaxCompany
            RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear()

            'TaxCompany_List
            RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()

            'TaxCompany_SimpleList
            RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()

            'TaxReturn_NonUSCompany
            RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()

            'TaxReturn_QuestionScreen
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()

            'TaxReturn_QuestionScreenCount
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()

            'TaxReturn_QuestionSet
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()

            'TaxReturn_ValidQuestionSet
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()

            'TaxReturn_WinScreenList
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

        End Sub
        ''' <summary>
        ''' Clears exactly the same nine lists as ExpireSaveRelatedCache; a list added to one sub
        ''' has to be added to the other if saves and deletes are to expire the same caches.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            'TaxCompany
            RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear()

            'TaxCompany_List
            RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()

            'TaxCompany_SimpleList
            RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()

            'TaxReturn_NonUSCompany
            RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()

            'TaxReturn_QuestionScreen
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()

            'TaxReturn_QuestionScreenCount
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()

            'TaxReturn_QuestionSet
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()

            'TaxReturn_ValidQuestionSet
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()

            'TaxReturn_WinScreenList
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
