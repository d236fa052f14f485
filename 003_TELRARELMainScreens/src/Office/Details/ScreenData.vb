' Keeps cache handles shared across the module and reports whether they are still usable. IsValid
' checks the main CacheItem first, then the two combo box items, each against its own data layer.
' Any item the data layer no longer holds, or whose expiry time has passed, is set to Nothing and
' makes IsValid return False.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers


Namespace Office.Details


Module SCREENDATA
#Region " Cache Item "

    Public Property CacheItem As CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
    Public Property EmailRemoteServerIDComboBox_CACHEITEM As CacheItem


    Public Function IsValid() As Boolean

        'Return False if a CacheItem doesn't exist, OR it has expired
        If (CacheItem Is Nothing) Then Return False
        ' Expiry is inclusive, so an item whose ExpiryDateTime equals DateTime.Now already counts
        ' as expired.
        If (RENNONOR.DataLayer.Office.CacheExists(CacheItem.CacheItemID) = False) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now) Then
            CacheItem = Nothing
            Return False
        End If

        ' A combo item left as Nothing passes. Checking stops at the first failure, so only that
        ' item is cleared.
        If (CurrencyIDComboBox_CACHEITEM IsNot Nothing) Then
            If (RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) = False) OrElse (CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If (EmailRemoteServerIDComboBox_CACHEITEM IsNot Nothing) Then
            If (RENNONOR.DataLayer.RemoteServer.CacheExists(EmailRemoteServerIDComboBox_CACHEITEM.CacheItemID) = False) OrElse (EmailRemoteServerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                EmailRemoteServerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If


        Return True

    End Function

#End Region


End Module


End Namespace
