' Holds the cache handles an improvement editor depends on, plus the values passed in when the
' editor is opened. SCREENDATA keeps one module-wide handle for the main record cache and one for
' each lookup combo box. IsValid decides whether those handles can still be reused and discards
' any that have expired or no longer exist in the data layer. SpawnParameters carries optional
' record IDs, and giving any of them a value marks the object as holding a spawn call value.
Namespace TaxCapitalGainPropertyImprovement.Editor

    ''' <summary>
    ''' Module state is shared across the whole process, so every editor instance reads and replaces
    ''' the same three handles.
    ''' </summary>
    Friend Module SCREENDATA
        Private _CacheItem As Common.DAL.Framework.CacheItem
        Public Property CacheItem As Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property
        Private _CurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
            Get
                Return _CurrencyIDComboBox_CACHEITEM
            End Get
            Set(value As Common.DAL.Framework.CacheItem)
                _CurrencyIDComboBox_CACHEITEM = value
            End Set
        End Property
        Private _ImprovementTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ImprovementTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
            Get
                Return _ImprovementTypeIDComboBox_CACHEITEM
            End Get
            Set(value As Common.DAL.Framework.CacheItem)
                _ImprovementTypeIDComboBox_CACHEITEM = value
            End Set
        End Property

        ''' <summary>
        ''' Checks the handles in a fixed order and stops at the first stale one, clearing only that
        ''' handle. For example, if both combo handles have expired, one call clears the currency
        ''' handle and returns False, and the improvement type handle is cleared by a later call
        ''' that reaches it. The main handle is required, while a combo handle that is still Nothing
        ''' passes.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) = False OrElse CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf ImprovementTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ImprovementType.CacheExists(ImprovementTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse ImprovementTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ImprovementTypeIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

    ''' <summary>
    ''' HasSpawnCallValue is sticky: it becomes True as soon as any ID gets a value and nothing here
    ''' resets it, so assigning Nothing afterwards leaves it True.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _HasSpawnCallValue As Boolean = False
        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Private _TaxCapitalGainPropertyID As Integer? = Nothing
        Public Property TaxCapitalGainPropertyID As Integer?
            Get
                Return _TaxCapitalGainPropertyID
            End Get
            Set(ByVal value As Integer?)
                _TaxCapitalGainPropertyID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _TaxCapitalGainPropertyImprovementID As Integer? = Nothing
        Public Property TaxCapitalGainPropertyImprovementID As Integer?
            Get
                Return _TaxCapitalGainPropertyImprovementID
            End Get
            Set(ByVal value As Integer?)
                _TaxCapitalGainPropertyImprovementID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Integer?)
                _TaxReturnID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
