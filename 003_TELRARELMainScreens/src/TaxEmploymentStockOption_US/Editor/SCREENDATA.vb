' Holds the editor screen's cached record entry and combo-box cache entry, and checks whether both
' are still usable. IsValid clears any entry whose cache no longer exists or has expired, so a
' caller that gets False has to load the data again. SpawnParameters carries the IDs used to open
' the screen and records whether any of them was supplied.
Namespace TaxEmploymentStockOption_US.Editor
Module SCREENDATA
    Property CacheItem As Common.DAL.Framework.CacheItem
    Property CompensationTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' An entry whose expiry equals Now already counts as expired.
        If Not Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now() Then
            CacheItem = Nothing
            Return False
        End If

        ' The combo-box entry is optional, so when it is Nothing the check still passes.
        If CompensationTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.RENNONOR.DataLayer.CompensationType.CacheExists(CompensationTypeIDComboBox_CACHEITEM.CacheItemID) Or CompensationTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Now() Then
                CompensationTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region " Object "

    Public Property TaxEmploymentStockOptionID As Integer?
        Set(value As Integer?)

            _TaxEmploymentStockOptionID = value

            ' Setting Nothing never resets the flag: setting 5 and then Nothing leaves
            ' HasSpawnCallValue True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
        Get
            Return _TaxEmploymentStockOptionID
        End Get
    End Property
    Private _TaxEmploymentStockOptionID As Integer? = Nothing

#End Region

#Region " Header "

    Public Property TaxReturnID As Integer?
        Set(value As Integer?)

            _TaxReturnID = value

            ' Either ID alone is enough to mark that a spawn value was given.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
        Get
            Return _TaxReturnID
        End Get
    End Property
    Private _TaxReturnID As Integer? = Nothing

#End Region
End Class

End Namespace
