' Keeps module-wide cache entries for the bank account screen data and its two lookup lists, and
' reports whether they are still usable. IsValid fails when the main entry is missing, or when any
' entry has gone from the data layer or its expiry time has passed. A failing entry is cleared, so
' later calls keep failing until it is set again.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_BankAccount.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property USBankAccountTypeIDComboBox_CACHEITEM As CacheItem
    Public Property USBankYNANswerIDComboBox_CACHEITEM As CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both tests; CacheItem is known to be non-null at this point.
        If DataLayer.TaxReturn_BankAccount.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Now() Then
            CacheItem = Nothing
            Return False
        End If

        ' A lookup entry that is Nothing is skipped, so only a stale lookup entry makes the check
        ' fail.
        If USBankAccountTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (DataLayer.BankAccountType.CacheExists(USBankAccountTypeIDComboBox_CACHEITEM.CacheItemID) = False Or USBankAccountTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Now()) Then
            USBankAccountTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If USBankYNANswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (DataLayer.YNAnswer.CacheExists(USBankYNANswerIDComboBox_CACHEITEM.CacheItemID) = False Or USBankYNANswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now()) Then
            USBankYNANswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
