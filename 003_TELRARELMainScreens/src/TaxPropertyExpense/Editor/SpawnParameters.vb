' Holds the IDs passed in when the expense editor is opened. Each ID setter records whether a real
' value was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxPropertyExpense.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Only the ID setters below ever change this, and only to True.
        ''' HasVisibleFilterSpawnCallValue is never changed in this class.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxPropertyExpenseID As Integer? = Nothing
        Public Property TaxPropertyExpenseID As Integer?
            Get
                Return _TaxPropertyExpenseID
            End Get
            Set(value As Integer?)
                _TaxPropertyExpenseID = value
                ' Assigning Nothing leaves the flag as it was. Once any ID has held a value, the
                ' flag stays True even if that ID is later cleared.
                If (value.HasValue) Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxPropertyID As Integer? = Nothing
        Public Property TaxPropertyID As Integer?
            Get
                Return _TaxPropertyID
            End Get
            Set(value As Integer?)
                _TaxPropertyID = value
                ' Same rule as the other IDs: any non-null assignment marks the parameters as
                ' carrying a spawn value.
                If (value.HasValue) Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                If (value.HasValue) Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
