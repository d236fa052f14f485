' Carries two optional IDs for the editor and tracks whether either was supplied, through
' HasSpawnCallValue.
Namespace TaxExpense_FEIEExpense.Editor
Public Class SpawnParameters
   Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

   Private _TaxExpenseID As Nullable(Of Integer) = Nothing

   Private _TaxReturnID As Nullable(Of Integer) = Nothing

   Public Sub New()
      Me.HasSpawnCallValue = False
         Me.HasVisibleFilterSpawnCallValue = False
   End Sub

   Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

   ''' <summary>
   ''' Nothing in this class changes this after the constructor sets it to False.
   ''' </summary>
   Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

   ''' <summary>
   ''' Setting a value turns HasSpawnCallValue on, but setting Nothing never turns it off: assigning
   ''' 5 and then Nothing leaves the ID empty and the flag True.
   ''' </summary>
   Public Property TaxExpenseID() As Nullable(Of Integer)
      Get
         Return _TaxExpenseID
      End Get
      Set(value As Nullable(Of Integer))
         _TaxExpenseID = value
         If value.HasValue Then
            HasSpawnCallValue = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Follows the same rule as TaxExpenseID; either ID alone is enough to set the flag.
   ''' </summary>
   Public Property TaxReturnID() As Nullable(Of Integer)
      Get
         Return _TaxReturnID
      End Get
      Set(value As Nullable(Of Integer))
         _TaxReturnID = value
         If value.HasValue Then
            HasSpawnCallValue = True
         End If
      End Set
   End Property


End Class
End Namespace
