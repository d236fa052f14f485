' Holds module-wide cache entries for the editor's record and its self-employment list. IsValid
' decides whether the cached data can still be used and clears any entry it finds stale.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework
Namespace TaxSelfEmploymentVehicle_US.Editor
	Module SCREENDATA
        Public Property CacheItem As CacheItem
        Public Property TaxSelfEmploymentIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean
            'Return True if the cached data exists and valid.

            If CacheItem Is Nothing Then
                Return False
            End If

            ' An entry is stale if RENNONOR's cache no longer has it, or if its expiry is now or
            ' earlier. With Or, both checks always run.
            If Not RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            'IDContainedInCombo
            If TaxSelfEmploymentIDComboBox_CACHEITEM Is Nothing Then
            Else
                ' A missing list entry is allowed, but an existing one that has gone stale is
                ' cleared and makes the whole check fail.
                If Not RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheExists(TaxSelfEmploymentIDComboBox_CACHEITEM.CacheItemID) Or TaxSelfEmploymentIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module
End Namespace
