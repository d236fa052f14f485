' Holds the editor's cached record and its Yes/No list, which are shared by the editor classes,
' and decides whether both can still be reused.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USUnemploymentBenefit.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False and clears the item when the record is missing, no longer cached in the
        ''' data layer, or expired. An expiry equal to now counts as expired. The Yes/No list is
        ''' checked only if it has been loaded.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            ElseIf USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                USUnemploymentBenefitYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
