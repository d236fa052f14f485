' Holds two cache entries for the screen in module-wide properties and tells whether they can
' still be used.
Namespace TaxReturn_FATCAAsset.Editor
Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property FATCAAssetYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' A missing or expired main entry is cleared, so later checks stop at the Nothing test.
        If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The combo box entry may be Nothing, but a stale one is cleared.
        If FATCAAssetYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(FATCAAssetYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
                OrElse FATCAAssetYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then

            FATCAAssetYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function
End Module
End Namespace
