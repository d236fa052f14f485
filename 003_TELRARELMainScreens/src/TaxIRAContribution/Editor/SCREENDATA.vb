' Holds module-wide cache entries for the IRA contribution editor and checks that they are still
' usable. IsValid requires the main entry but treats each combo-box entry as optional, and it
' clears any entry that has expired or no longer exists in its data layer.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxIRAContribution.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Property IRATypeIDComboBox_CACHEITEM As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An entry whose ExpiryDateTime equals Date.Now already counts as expired. Clearing it
        ' makes later calls fail at the Nothing check until a new entry is assigned.
        If (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            'MAKE SURE WE HAVE A FRESH CACHEITEM
            CacheItem = Nothing
            Return False
        End If


        ' A missing combo entry passes, and these checks run only once the main entry is valid.
        If IRATypeIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.IRAType.CacheExists(IRATypeIDComboBox_CACHEITEM.CacheItemID)) OrElse
            IRATypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            'MAKE SURE WE HAVE A FRESH CACHEITEM
            IRATypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID)) OrElse
            TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            'MAKE SURE WE HAVE A FRESH CACHEITEM
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
