' Holds the editor's screen-level cache items and checks whether they can still be used. IsValid
' needs the main cache item to exist in the data layer and not be expired. The combo box item is
' optional, but if it is set it must pass the same test. Any item that fails is reset to Nothing
' before False is returned.
Imports TELRAREL.Common.DAL

Namespace TaxPFICSale.Editor


    Module SCREENDATA

        'Cache Items Screen Level:
        Public Property CacheItem As Framework.CacheItem
        Public Property SoldInFullYNAnswerIDComboBox_CACHEITEM As Framework.CacheItem

        Public Function IsValid() As Boolean
            'check each cache item and return boolean
            If CacheItem Is Nothing Then Return False
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            'cache item reference
            If Not SoldInFullYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(SoldInFullYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or SoldInFullYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ' Once this item is cleared, a later IsValid skips this check, so it can return
                ' True with the combo item absent.
                SoldInFullYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
