' Holds the editor's cached record and lookup list as module-level state, shared by every caller,
' and checks whether they are still usable.
Option Strict On

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_EducationExpense.Editor

    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property EducationExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' The record cache fails when it is missing, is no longer held by the data layer or has
        ''' expired, and it is then cleared. The lookup cache is checked only when present, so a
        ''' missing lookup list alone still returns True.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing OrElse
               Not RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheExists(CacheItem.CacheItemID) OrElse
               (CacheItem.ExpiryDateTime < Date.Now) Then
                CacheItem = Nothing
                Return False
            ElseIf EducationExpenseYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
               (Not RENNONOR.DataLayer.YNAnswer.CacheExists(EducationExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse
               (EducationExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime < Date.Now)) Then
                EducationExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        End Function
    End Module
End Namespace
