' Holds module-wide cache handles for the editor's data and its two lookup lists, and IsValid
' reports whether they are still usable, clearing any handle whose entry is missing or expired.
Imports TELRAREL.Common.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_Client.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property PhoneCodeCountryIDComboBox_CACHEITEM As CacheItem
    Public Property SexIDComboBox_CACHEITEM As CacheItem


    Public Function IsValid() As Boolean

        ' Without a main cache item the result is False, whereas a lookup handle that is Nothing
        ' is simply skipped.
        If CacheItem Is Nothing Then

            Return False

        End If

        ' An item that expires exactly now counts as stale, and checking stops at the first
        ' failure, so later handles are not cleared.
        If Not DataLayer.TaxReturn_Client.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing

            Return False

        End If

        If PhoneCodeCountryIDComboBox_CACHEITEM IsNot Nothing Then

            If Not DataLayer.Country_PhoneCode.CacheExists(PhoneCodeCountryIDComboBox_CACHEITEM.CacheItemID) _
                Or PhoneCodeCountryIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                PhoneCodeCountryIDComboBox_CACHEITEM = Nothing

                Return False

            End If

        End If

        If SexIDComboBox_CACHEITEM IsNot Nothing Then

            If Not DataLayer.Sex.CacheExists(SexIDComboBox_CACHEITEM.CacheItemID) _
                Or SexIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                SexIDComboBox_CACHEITEM = Nothing

                Return False

            End If

        End If

        Return True

    End Function


End Module
End Namespace
