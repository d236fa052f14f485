' Carries optional tax gift and tax return IDs for opening the editor, and raises
' HasSpawnCallValue once either ID gets a non-null value.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxGift_FromCorp.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' This flag is sticky: the setters only raise it, so assigning Nothing to an ID later leaves
    ''' it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Neither ID setter touches this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _TaxGiftID As Integer? = Nothing

    Public Property TaxGiftID As Integer?
      Get
        Return _TaxGiftID
      End Get
      Set(ByVal value As Integer?)
        _TaxGiftID = value
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property


    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(ByVal value As Integer?)
        _TaxReturnID = value
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property


  End Class

End Namespace
