Option Explicit On
Option Strict On
Option Infer On

Imports System.ComponentModel

Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_StateFilingIdentity.Editor
    Friend Module SCREENDATA
        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property IdentityIssuingUSStateIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property IdentityTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property SpouseIdentityTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            If IdentityIssuingUSStateIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.USState.CacheExists(IdentityIssuingUSStateIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(IdentityIssuingUSStateIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                IdentityIssuingUSStateIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If IdentityTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.IdentityType.CacheExists(IdentityTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(IdentityTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                IdentityTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.USState.CacheExists(SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If SpouseIdentityTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.IdentityType.CacheExists(SpouseIdentityTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(SpouseIdentityTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                SpouseIdentityTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function

    End Module


    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
