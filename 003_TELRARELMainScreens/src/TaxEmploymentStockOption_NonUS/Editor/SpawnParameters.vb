' Carries the optional record IDs passed when the editor is opened. Giving either ID a value
' raises HasSpawnCallValue. Setting an ID to Nothing does not lower the flag, so once it is raised
' it stays True.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxEmploymentStockOption_NonUS.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region " Class Members "
    Private _TaxEmploymentStockOptionID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing
#End Region

#Region " Class Properties "
    Public Property TaxEmploymentStockOptionID As Integer?
        Get
            Return Me._TaxEmploymentStockOptionID
        End Get
        Set(ByVal value As Integer?)
            Me._TaxEmploymentStockOptionID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Public Property TaxReturnID As Integer?
        Get
            Return Me._TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            ' For example, setting TaxReturnID to 5 and then to Nothing leaves the ID empty while
            ' HasSpawnCallValue remains True.
            Me._TaxReturnID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
