' Carries the optional tax gift and tax return ids used to open the editor, and raises
' HasSpawnCallValue whenever either id is given a value.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxGift_ToPerson.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "ISpawnParameters Interfaces"

        ''' <summary>
        ''' Starts False and is only raised by the id setters below, never lowered.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Screen Properties"

        Private _TaxGiftID As Integer? = Nothing
        Public Property TaxGiftID As Integer?
            Set(value As Integer?)
                _TaxGiftID = value
                ' Assigning Nothing leaves the flag as it was, so once either id has held a value
                ' the flag stays True even if both ids are later cleared.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
            Get
                Return _TaxGiftID
            End Get
        End Property

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Set(value As Integer?)
                _TaxReturnID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
            Get
                Return _TaxReturnID
            End Get
        End Property

#End Region

    End Class

End Namespace
