' Carries optional values passed when one screen opens another, together with flags that report
' whether any value was given. Each ID setter raises HasSpawnCallValue when it receives a value
' but never lowers it. The flag therefore stays True until a caller sets it back to False
' directly.
Imports TELRAREL.Main.Screens
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Interfaces

Namespace Global.TELRAREL.Main
    Public Class SpawnParameters
        Implements ISpawnParameters

        ' 
        ' N.B. Any time a non-null value is set via this Interface, the
        '      HasSpawnCallValue is automatically set to True.
        '
        Private _HasSpawnCallValue As Boolean = False
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(Value As Boolean)
                _HasSpawnCallValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike HasSpawnCallValue, none of the ID setters change this flag; only direct
        ''' assignment does.
        ''' </summary>
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(Value As Boolean)
                _HasVisibleFilterSpawnCallValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing stores Nothing but leaves HasSpawnCallValue unchanged. For example,
        ''' setting 5 and then Nothing still leaves the flag True.
        ''' </summary>
        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(Value As Integer?)
                _ClientID = Value
                If Value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _ClientPriceID As Integer? = Nothing
        Public Property ClientPriceID As Integer?
            Get
                Return _ClientPriceID
            End Get
            Set(Value As Integer?)
                _ClientPriceID = Value
                If Value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' Follows the same rule as ClientID and ClientPriceID: a value with HasValue True sets the
        ''' flag, and Nothing does not clear it.
        ''' </summary>
        Private _ProjectTypeID As Integer? = Nothing
        Public Property ProjectTypeID As Integer?
            Get
                Return _ProjectTypeID
            End Get
            Set(Value As Integer?)
                _ProjectTypeID = Value
                If Value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
