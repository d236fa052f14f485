' Holds cache handles for the editor as module-level properties, shared by every caller in the
' process. There is one handle for the tax payment data and one for each lookup combo box. IsValid
' checks the main handle first and then each combo handle. It returns False at the first handle
' whose cache entry no longer exists in its data-layer class or whose expiry time has passed. A
' stale handle is set to Nothing before returning, so later calls see it as absent rather than
' stale.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces

Namespace TaxPayment_NonUS.Editor
Friend Module SCREENDATA
    Public Property CacheItem As CacheItem

    Public Property CountryIDComboBox_CACHEITEM As CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
    Public Property TaxPaymentTypeIDComboBox_CACHEITEM As CacheItem
    Public Property TaxTypeIDComboBox_CACHEITEM As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' A missing main handle makes the result invalid, but a missing combo handle is skipped.
    ''' Checking stops at the first stale handle, so stale handles later in the order stay set until
    ''' a later call reaches them.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both sides, so CacheExists is called even when the expiry test alone would
        ' fail. An expiry equal to the current time already counts as expired.
        If (Not RENNONOR.DataLayer.TaxPayment.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Each combo handle is checked against its own data-layer class, with the same rules as
        ' the main handle. Only the handle that failed is cleared.
        If Not CountryIDComboBox_CACHEITEM Is Nothing Then
            If (Not RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID)) Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CountryIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not CurrencyIDComboBox_CACHEITEM Is Nothing Then
            If (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID)) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not TaxPaymentTypeIDComboBox_CACHEITEM Is Nothing Then
            If (Not RENNONOR.DataLayer.TaxPaymentType.CacheExists(TaxPaymentTypeIDComboBox_CACHEITEM.CacheItemID)) Or TaxPaymentTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TaxPaymentTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not TaxTypeIDComboBox_CACHEITEM Is Nothing Then
            If (Not RENNONOR.DataLayer.TaxType.CacheExists(TaxTypeIDComboBox_CACHEITEM.CacheItemID)) Or TaxTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TaxTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not TSJTypeIDComboBox_CACHEITEM Is Nothing Then
            If (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID)) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when the main handle is live and every combo handle is either absent or
        ' live.
        Return True
    End Function
End Module
End Namespace
