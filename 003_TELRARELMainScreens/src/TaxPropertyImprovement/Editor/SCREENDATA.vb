' Keeps module-wide cache entries for the editor screen, one for its main data and one for each
' combo box list, and checks whether they can still be used.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TaxPropertyImprovement.Editor
    Friend Module SCREENDATA

        Property CacheItem As CacheItem
        Property CurrencyIDComboBox_CACHEITEM As CacheItem
        Property ImprovementTypeIDComboBox_CACHEITEM As CacheItem


        ''' <summary>
        ''' The main entry must be present, but a combo box entry that is Nothing passes. The check
        ''' stops at the first entry whose cache is gone or whose ExpiryDateTime is at or before
        ''' now, clears that entry and returns False. Entries after it are only checked on a later
        ''' call.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False

            ElseIf Not CurrencyIDComboBox_CACHEITEM Is Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf Not ImprovementTypeIDComboBox_CACHEITEM Is Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ImprovementType.CacheExists(ImprovementTypeIDComboBox_CACHEITEM.CacheItemID) Or ImprovementTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ImprovementTypeIDComboBox_CACHEITEM = Nothing
                Return False

            Else
                Return True

            End If

        End Function

    End Module
End Namespace
