Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Namespace TaxReturn_NonUSPartnership.Editor
    ''' <summary>
    ''' Module members are shared, so both cache items and IsValid hold one state for the whole
    ''' process, not one per open screen.
    ''' </summary>
    Module SCREENDATA
#Region "ScreenType Variables"
        ''' <summary>
        ''' A missing or expired item is set to Nothing before returning False. The yes/no list is
        ''' checked only once loaded.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both sides, so CacheExists is called even for an item that has already
            ' expired. The <= test treats an item whose expiry equals the current time as expired.
            If Not RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            ' AndAlso skips the check while the answer item is Nothing. Clearing it on failure
            ' makes the next call pass this test.
            If NonUSPartnershipYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSPartnershipYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSPartnershipYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                NonUSPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            ' Reached only when the main item exists and is unexpired, and the answer item is
            ' either unloaded or still valid.
            Return True
        End Function

        Public Property CacheItem As CacheItem

        Public Property NonUSPartnershipYNAnswerIDComboBox_CACHEITEM As CacheItem
#End Region
    End Module 'SCREENDATA
End Namespace
