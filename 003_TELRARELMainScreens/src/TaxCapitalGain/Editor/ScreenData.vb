Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxCapitalGain.Editor

    ''' <summary>
    ''' Module members are shared state for the whole process, so every caller sees and clears the
    ''' same four cache items; IsValid reads them all and clears at most one per call.
    ''' </summary>
    Friend Module SCREENDATA

        ''' <summary>
        ''' Backing field for the main cache item, checked against DataLayer.TaxCapitalGain in
        ''' IsValid; Nothing makes IsValid return False.
        ''' </summary>
        Private _CacheItem As DAL.Framework.CacheItem
        Public Property CacheItem() As DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here means this combo cache is not tracked, and IsValid then skips it rather
        ''' than failing.
        ''' </summary>
        Private _CountryIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property CountryIDComboBox_CACHEITEM() As DAL.Framework.CacheItem
            Get
                Return _CountryIDComboBox_CACHEITEM
            End Get
            Set(ByVal value As DAL.Framework.CacheItem)
                _CountryIDComboBox_CACHEITEM = value
            End Set
        End Property

        Private _CurrencyIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM() As DAL.Framework.CacheItem
            Get
                Return _CurrencyIDComboBox_CACHEITEM
            End Get
            Set(ByVal value As DAL.Framework.CacheItem)
                _CurrencyIDComboBox_CACHEITEM = value
            End Set
        End Property

        Private _TSJTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM() As DAL.Framework.CacheItem
            Get
                Return _TSJTypeIDComboBox_CACHEITEM
            End Get
            Set(ByVal value As DAL.Framework.CacheItem)
                _TSJTypeIDComboBox_CACHEITEM = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True only when the main cache item exists and every combo cache that is set is
        ''' still present and unexpired. The first stale item found is cleared and the rest are not
        ''' checked in that call.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' A missing main cache always means invalid, and it stays invalid on later calls once
            ' cleared below.
            If CacheItem Is Nothing Then
                Return False
            ElseIf DataLayer.TaxCapitalGain.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            ElseIf CountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) = False Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' Once cleared, this item is Nothing, so the next call skips it and can return
                ' True if the remaining items pass, even though this combo's cache is gone.
                CountryIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) = False Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                ' Reached only when the main cache is present and live and each combo cache is
                ' either Nothing or present and unexpired.
                Return True
            End If

        End Function

    End Module


    ''' <summary>
    ''' Holds the values handed to the editor when it is opened. Setting either ID turns on
    ''' HasSpawnCallValue.
    ''' </summary>
    Public Class SpawnParameters
        Implements Interfaces.ISpawnParameters

#Region " Properties "

        ''' <summary>
        ''' Starts False. The ID setters and direct assignment are the only things that change it,
        ''' and the ID setters only ever set it to True.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Public Property HasSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        ''' <summary>
        ''' No other member here changes this flag, so it stays False unless assigned directly.
        ''' </summary>
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing means no record was passed. For example, setting TaxReturnID to 5 and then
        ''' TaxCapitalGainID to Nothing still leaves HasSpawnCallValue True.
        ''' </summary>
        Private _TaxCapitalGainID As Nullable(Of Integer) = Nothing
        Public Property TaxCapitalGainID As Nullable(Of Integer)
            Get
                Return _TaxCapitalGainID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _TaxCapitalGainID = value
                ' Only ever sets the flag, never clears it. Assigning Nothing later leaves
                ' HasSpawnCallValue True.
                If value.HasValue = True Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _TaxReturnID As Nullable(Of Integer) = Nothing
        Public Property TaxReturnID As Nullable(Of Integer)
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _TaxReturnID = value
                ' Either ID having a value is enough to mark the screen as opened with a passed
                ' value.
                If value.HasValue = True Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
