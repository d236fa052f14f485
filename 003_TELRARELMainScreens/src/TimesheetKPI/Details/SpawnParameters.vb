' Holds optional date-range, team member and tab values, plus two flags exposed through
' ISpawnParameters that record whether any value was supplied. Setting DateFrom, DateTo or
' TeamMemberUID to a value raises both flags. Setting IsTimesheetKPITab to True raises only
' HasSpawnCallValue.
Namespace TimesheetKPI.Details

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


#Region " Properties "

        ''' <summary>
        ''' Starts False. The value setters below only ever raise it to True; only a direct
        ''' assignment through the property can lower it.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False

        Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return Me._HasSpawnCallValue
            End Get
            Set(ByVal Value As Boolean)
                Me._HasSpawnCallValue = Value
            End Set
        End Property
        Private _HasVisibleFilterSpawnCallValue As Boolean = False

        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return Me._HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal Value As Boolean)
                Me._HasVisibleFilterSpawnCallValue = Value
            End Set
        End Property

        Private _DateFrom As Date? = Nothing
        Public Property DateFrom() As Date?
            Get
                Return _DateFrom
            End Get
            Set(ByVal Value As Date?)

                _DateFrom = Value

                ' Assigning Nothing stores Nothing but leaves both flags as they were, so clearing
                ' a value does not clear the flags.
                If Value.HasValue Then Me.HasSpawnCallValue = True
                If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True

            End Set
        End Property

        Private _DateTo As Date? = Nothing
        Public Property DateTo() As Date?
            Get
                Return _DateTo
            End Get
            Set(ByVal Value As Date?)

                _DateTo = Value

                If Value.HasValue Then Me.HasSpawnCallValue = True
                If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True

            End Set
        End Property

        ''' <summary>
        ''' Defaults to False rather than Nothing, so reading it before any assignment gives
        ''' HasValue True.
        ''' </summary>
        Private _IsTimesheetKPITab As Boolean? = False
        Public Property IsTimesheetKPITab() As Boolean?

            Get
                Return Me._IsTimesheetKPITab
            End Get
            Set(ByVal value As Boolean?)

                Me._IsTimesheetKPITab = value

                If value.HasValue Then
                    ' Only True raises a flag. False leaves HasSpawnCallValue unchanged, and
                    ' neither case touches HasVisibleFilterSpawnCallValue.
                    Select Case value
                        Case True
                            Me.HasSpawnCallValue = True
                    End Select
                End If

            End Set

        End Property

        Private _TeamMemberUID As Integer? = Nothing
        Public Property TeamMemberUID() As Integer?
            Get
                Return _TeamMemberUID
            End Get
            Set(ByVal Value As Integer?)

                ' Same rule as the dates: a value raises both flags, and Nothing raises neither.
                _TeamMemberUID = Value

                If Value.HasValue Then Me.HasSpawnCallValue = True
                If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True

            End Set
        End Property

#End Region


    End Class

End Namespace
