' Keeps module-level cache items for the screen's main record and its two combo box lists, shared
' by every caller of this module. IsValid requires the main item, while each combo item is checked
' only if it is set. An item whose cache entry no longer exists in the data layer, or whose expiry
' time has passed, is cleared and makes the check fail.
Imports TELRAREL.Common.Helpers
Namespace TaxReturn_HSAContribution.Editor
    Friend Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Property HSAContributionYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Property HSACoverageTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when every set item is current; it stops at the first stale item, so
        ''' items after it are left for the next call to check.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing means the next call returns False at once.
                CacheItem = Nothing
                Return False
            End If

            If HSAContributionYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.YNAnswer.CacheExists(HSAContributionYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or HSAContributionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    HSAContributionYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If HSACoverageTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.HSACoverageType.CacheExists(HSACoverageTypeIDComboBox_CACHEITEM.CacheItemID) Or HSACoverageTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    HSACoverageTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

End Namespace
