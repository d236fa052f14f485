' Keeps cache handles for the ISA screen's main data and for its two combo-box lists in
' module-level state shared by the whole program. IsValid checks the handles in order and clears
' the first one that has expired or is missing from the data layer.
Option Strict On
Option Explicit On
Option Infer Off

Namespace TaxReturn_ISA.Editor

Module SCREENDATA

#Region "SCREEN_CACHING"

    ''' <summary>
    ''' Required handle: IsValid returns False whenever it is Nothing.
    ''' </summary>
    Private _CacheItem As Common.DAL.Framework.CacheItem

    Public Property CacheItem() As Common.DAL.Framework.CacheItem
        Get
            Return _CacheItem
        End Get
        Set(Value As Common.DAL.Framework.CacheItem)
            _CacheItem = Value
        End Set
    End Property

    ''' <summary>
    ''' The combo handles are optional, and a Nothing handle passes the check.
    ''' </summary>
    Private _ISATypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Property ISATypeIDComboBox_CACHEITEM() As Common.DAL.Framework.CacheItem
        Get
            Return _ISATypeIDComboBox_CACHEITEM
        End Get
        Set(Value As Common.DAL.Framework.CacheItem)
            _ISATypeIDComboBox_CACHEITEM = Value
        End Set
    End Property

    Private _ISAYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Property ISAYNAnswerIDComboBox_CACHEITEM() As Common.DAL.Framework.CacheItem
        Get
            Return _ISAYNAnswerIDComboBox_CACHEITEM
        End Get
        Set(Value As Common.DAL.Framework.CacheItem)
            _ISAYNAnswerIDComboBox_CACHEITEM = Value
        End Set
    End Property

    ''' <summary>
    ''' Stops at the first failing check, clearing only that handle. For example, if the main item
    ''' is live and the ISA type item has expired, the type handle is cleared and False is returned,
    ''' and the yes/no handle isn't examined until the next call.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False

        ElseIf (Not Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False

        ElseIf (Not ISATypeIDComboBox_CACHEITEM Is Nothing) AndAlso ((Not Common.Helpers.RENNONOR.DataLayer.ISAType.CacheExists(ISATypeIDComboBox_CACHEITEM.CacheItemId)) Or ISATypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ISATypeIDComboBox_CACHEITEM = Nothing
            Return False

        ElseIf (Not ISAYNAnswerIDComboBox_CACHEITEM Is Nothing) AndAlso ((Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(ISAYNAnswerIDComboBox_CACHEITEM.CacheItemId)) Or ISAYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            ISAYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        Return True

    End Function

#End Region

End Module

End Namespace
