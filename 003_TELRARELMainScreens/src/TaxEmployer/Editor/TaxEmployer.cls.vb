' Tracks the cached data that a tax employer editor screen relies on and the IDs that open that
' screen. SCREENDATA keeps one main cache item plus optional cache items for the currency,
' employer type and TSJ type combo boxes. IsValid checks each one against the data layer and its
' expiry time, and forgets any that are stale. SpawnParameters carries an optional tax employer ID
' and tax return ID, and raises its spawn flag when either is given a value.
Imports RalnoRo
Imports RalnoRo.Reporting
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.EnumsAndCodes
Imports TELRAREL.Common.Helpers

Namespace TaxEmployer.Editor

    Module SCREENDATA
        Property CacheItem As Common.DAL.Framework.CacheItem
        Property DefaultCurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Property EmployerTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Property TSJTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            ' Assigning to the function name sets the default result, so reaching End Function
            ' without an early Return yields True.
            IsValid = True
            If CacheItem Is Nothing Then Return False

            ' An expiry time equal to now already counts as expired. Clearing the item makes later
            ' calls fail fast at the Nothing check.
            If Not RENNONOR.DataLayer.TaxEmployer.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' Combo box caches are optional and skipped when Nothing. The checks run in order and
            ' stop at the first stale item, so later stale items are only cleared on a subsequent
            ' call.
            If DefaultCurrencyIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.Currency.CacheExists(DefaultCurrencyIDComboBox_CACHEITEM.CacheItemID) Or DefaultCurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    DefaultCurrencyIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If EmployerTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.EmployerType.CacheExists(EmployerTypeIDComboBox_CACHEITEM.CacheItemID) Or EmployerTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    EmployerTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If TSJTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TSJTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

        End Function

    End Module

    Public Class SpawnParameters
        Implements WinForms.Interfaces.ISpawnParameters

        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Private _TaxEmployerID As Integer? = Nothing
        Private _TaxReturnID As Integer? = Nothing

        Public Property HasSpawnCallValue() As Boolean Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property
        Public Property HasVisibleFilterSpawnCallValue() As Boolean _
            Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Public Property TaxEmployerID() As Integer?
            Get
                Return _TaxEmployerID
            End Get
            Set(value As Integer?)
                _TaxEmployerID = value
                ' The flag is only ever switched on here, never off. Setting 5 and then Nothing
                ' leaves HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Public Property TaxReturnID() As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Same rule as TaxEmployerID: either ID having a value marks the parameters as a
                ' spawn call.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
