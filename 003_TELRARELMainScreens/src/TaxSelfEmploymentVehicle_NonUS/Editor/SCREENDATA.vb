' Holds the editor's cache handles in module-level properties that every caller shares. IsValid
' accepts them only if the main item is present, still exists in the data layer and has not
' expired, and if the combo item, when present, passes the same checks.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Property TaxSelfEmploymentIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both operands. An ExpiryDateTime exactly equal to DateTime.Now counts
            ' as expired.
            If Not Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' A missing combo cache item is allowed. A stale one is cleared but leaves CacheItem
            ' in place.
            If TaxSelfEmploymentIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheExists(TaxSelfEmploymentIDComboBox_CACHEITEM.CacheItemID) Or TaxSelfEmploymentIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module
End Namespace
