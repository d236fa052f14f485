' Holds the cached record and the two combo lookups used by the editor, and checks whether they
' are still usable.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels

Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TaxReturn_NonUSTrust.Editor

    ''' <summary>
    ''' Module members are shared, so every editor instance in the process sees the same cache
    ''' items.
    ''' </summary>
    Module SCREENDATA

        Property CacheItem As Common.DAL.Framework.CacheItem

        Property NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Property NonUSTrustYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False when there is no record, or when any cached item's entry has vanished or
        ''' expired; the first stale item found is cleared and checking stops there. A lookup that
        ''' is Nothing does not make the result False.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Now Then
                CacheItem = Nothing
                Return False
            ElseIf NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False OrElse NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
                NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf NonUSTrustYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSTrustYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False OrElse NonUSTrustYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
                NonUSTrustYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
