' Parameter object handed to the TaxGift_FromPerson editor when it is spawned, carrying two
' optional IDs and the two ISpawnParameters flags. Assigning a value to either ID also sets
' HasSpawnCallValue. Assigning Nothing leaves the flag as it was.
Option Explicit On
Option Infer On
Option Strict On

Imports RalnoRo.WinForms.Interfaces

Namespace TaxGift_FromPerson.Editor
Public Class SpawnParameters : Implements ISpawnParameters

    Public Sub New()

    End Sub

#Region "   INTERFACE MEMBERS   "

    Private _HasSpawnCallValue As Boolean = False
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    ''' <summary>
    ''' Neither ID setter changes this flag; only direct assignment does.
    ''' </summary>
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property

#End Region

#Region "   PROPERTIES  "

    Private _TaxGiftID As Integer? = Nothing
    Public Property TaxGiftID As Integer?
        Get
            Return _TaxGiftID
        End Get
        Set(value As Integer?)

            _TaxGiftID = value

            ' Only a non-null ID raises the flag, and nothing here lowers it. Once either ID has
            ' set it, HasSpawnCallValue stays True even if that ID is later set back to Nothing,
            ' unless it is set to False directly.
            If value.HasValue Then

                Me.HasSpawnCallValue = True

            End If
        End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)

            _TaxReturnID = value

            ' This uses the same rule as TaxGiftID, so either ID on its own makes
            ' HasSpawnCallValue True.
            If value.HasValue Then

                Me.HasSpawnCallValue = True

            End If
        End Set
    End Property

#End Region

End Class
End Namespace
