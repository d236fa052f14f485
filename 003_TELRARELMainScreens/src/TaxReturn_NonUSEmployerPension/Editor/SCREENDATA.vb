' Holds the screen's cache entries in module-level properties, which all code in the process
' shares. IsValid decides whether they can still be used and clears any entry that has expired or
' no longer exists in the data layer.
Imports TELRAREL.Common

Imports Telerik.WinControls.UI

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR


Namespace TaxReturn_NonUSEmployerPension.Editor


#Region "Cache Classes"


Module SCREENDATA

    Public Property CacheItem As DAL.Framework.CacheItem
    

    Public Property NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM As Framework.CacheItem
    Public Property NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM As Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides, so CacheExists runs even for an entry that has already expired.
        ' For example, an expiry of 10:00 checked at 10:05 clears CacheItem and returns False.
        If DataLayer.TaxReturn_NonUSEmployerPension.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' A lookup cache that is Nothing counts as valid; only a stale one fails. The early return
        ' means the answer cache is not checked on that call.
        If Not NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM Is Nothing AndAlso (
                DataLayer.PensionContributionType.CacheExists(NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse
                NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If Not NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (
                DataLayer.YNAnswer.CacheExists(NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False OrElse
                NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module


#End Region


End Namespace
