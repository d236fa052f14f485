' Holds two shared cache entries for the editor. IsValid reports whether they still exist and have
' not expired, and clears any stale one.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxDividend_US.Editor
Module SCREENDATA

  Public Property [CacheItem] As CacheItem

  Public Property [TSJTypeIDComboBox_CACHEITEM] As CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    ' Uses Or, so both checks run. A missing or expired entry is set to Nothing, so later calls
    ' return False at the earlier Nothing check.
    If Not DataLayer.TaxDividend.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' The combo box entry is optional: when it is Nothing, the check passes.
    If Not TSJTypeIDComboBox_CACHEITEM Is Nothing Then
      If Not DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        TSJTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
