' Keeps the screen's view cache entry and combo-box cache entry in module state shared across the
' process. IsValid requires the view entry to exist, be known to the data layer and not be
' expired; the combo entry is checked only when set.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Module SCREENDATA
        Public Property CacheItem As CacheItem
        Public Property AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM As CacheItem

#Region " METHODS "

        Public Function IsValid() As Boolean

            'Check Screen View Cache
            If CacheItem Is Nothing Then Return False
            ' An expiry time equal to now already counts as expired; clearing the entry makes
            ' later calls fail at the Nothing check.
            If RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            'AdvanceChildTaxCreditYNAnswerIDComboBox
            If AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False OrElse AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

#End Region

    End Module

End Namespace
