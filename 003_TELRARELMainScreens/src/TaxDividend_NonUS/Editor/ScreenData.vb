' Keeps shared cache items for the editor's main record and for the country, currency and
' recipient combo lists. IsValid reports whether they are still usable. Because this is a module,
' these properties are shared by every caller in the project.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace TaxDividend_NonUS.Editor
Friend Module SCREENDATA

#Region "Private Screen Level Props"

    Public Property CacheItem As CacheItem

    Public Property CountryIDComboBox_CACHEITEM As CacheItem

    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem

    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

#End Region

#Region "SCREEN VALIDATION EDITOR"

    ''' <summary>
    ''' Checks the items in a fixed order and stops at the first failure, clearing only that item.
    ''' The main item must be set, exist in its data-layer cache and not be expired. A combo item
    ''' that is Nothing passes its check. For example, if country has expired, it is cleared and
    ''' False is returned, and currency is never checked.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' A Date.Compare result of zero or less means an expiry equal to or earlier than now
        ' counts as expired.
        If CacheItem Is Nothing OrElse (Not RENNONOR.DataLayer.TaxDividend.CacheExists(CacheItem.CacheItemID)) OrElse (Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then

            CacheItem = Nothing

            Return False

        ElseIf CountryIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID)) OrElse (Date.Compare(CountryIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0)) Then

            CountryIDComboBox_CACHEITEM = Nothing

            Return False

        ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID)) OrElse (Date.Compare(CurrencyIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0)) Then

            CurrencyIDComboBox_CACHEITEM = Nothing

            Return False

        ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID)) OrElse (Date.Compare(TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0)) Then

            TSJTypeIDComboBox_CACHEITEM = Nothing

            Return False

        Else

            Return True

        End If

    End Function

#End Region

End Module
End Namespace
