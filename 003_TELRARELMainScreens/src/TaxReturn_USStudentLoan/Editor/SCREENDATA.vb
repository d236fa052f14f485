' Keeps the loaded tax return row and the yes/no lookup as module-level state, shared by all users
' of this namespace. IsValid checks whether they can still be used, and drops any entry that has
' expired or is no longer in the data layer's cache.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USStudentLoan.Editor

    Module SCREENDATA

        Property CacheItem As DAL.Framework.CacheItem
        Property USStudentLoanYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' The lookup is checked only when present, so a missing lookup does not make the data
            ' invalid.
            If USStudentLoanYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(USStudentLoanYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USStudentLoanYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                USStudentLoanYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
