' Holds the optional dividend and tax return IDs given to the editor and records whether either
' was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxDividend_NonUS.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Each ID setter sets this to True when given a value. Assigning Nothing never resets it, so
    ''' it stays True once set.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Nothing in this class changes this value, so it stays False unless set directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    Public Property TaxDividendID As Integer?
        Get
            Return _TaxDividendID
        End Get
        Set(ByVal value As Integer?)
            _TaxDividendID = value
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _TaxDividendID As Integer? = Nothing


    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            _TaxReturnID = value
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _TaxReturnID As Integer? = Nothing


End Class
End Namespace
