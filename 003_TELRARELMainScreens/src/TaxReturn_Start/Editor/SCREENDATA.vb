' Validates the cached data that the tax-return start editor depends on: one required cache item
' for the main record and optional cache items for each combo box list. IsValid checks the main
' item first, then each combo item that has been set, asking the matching data-layer helper
' whether the cache still exists and comparing its expiry with the current time. The properties
' are module-level, so every caller shares one set of handles. The first failing item is cleared
' and False is returned at once.
Imports TELRAREL.Common

Namespace TaxReturn_Start.Editor
    Module SCREENDATA

        ''' <summary>
        ''' Required handle; while it is Nothing, IsValid returns False without looking at any combo
        ''' item.
        ''' </summary>
        Public Property CacheItem() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property ConsentYNAnswerIDComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property CopyFromYNAnswerIDComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property CountryIDComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property ProformaYNAnswerIDComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property FromTaxReturnIDComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxYearComboBox_CACHEITEM() As TELRAREL.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Both conditions are always evaluated because Or does not short-circuit. An expiry
            ' equal to now counts as expired: an expiry of 10:00:00 checked at 10:00:00 makes
            ' Compare return 0, so the item fails.
            If Not Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the handle makes later calls fail at the Nothing check without querying
                ' the data layer again.
                CacheItem = Nothing
                Return False
            End If

            ' Combo items are optional: a Nothing handle is skipped and does not make the data
            ' invalid.
            If ConsentYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ConsentYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(ConsentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ConsentYNAnswerIDComboBox_CACHEITEM = Nothing
                    ' Returning at the first failure means later combo items are not checked in
                    ' this call, so a stale one further down keeps its value until a later call
                    ' reaches it.
                    Return False
                End If
            End If

            If CopyFromYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(CopyFromYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(CopyFromYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    CopyFromYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CountryIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(CountryIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    CountryIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProformaYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ProformaYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(ProformaYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ProformaYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If FromTaxReturnIDComboBox_CACHEITEM IsNot Nothing Then
                ' Each list is checked against its own data-layer helper, so the CacheItemID must
                ' come from that same helper.
                If Not Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheExists(FromTaxReturnIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(FromTaxReturnIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    FromTaxReturnIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If TaxYearComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheExists(TaxYearComboBox_CACHEITEM.CacheItemID) Or Date.Compare(TaxYearComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    TaxYearComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when the main item exists and is unexpired and every combo item that
            ' was set also passed.
            Return True
        End Function

    End Module
End Namespace
