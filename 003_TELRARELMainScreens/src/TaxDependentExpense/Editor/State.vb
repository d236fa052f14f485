' Holds a read-only snapshot of the editor's mode and flags. Add and Edit give the mode, and the
' other two flags tell whether a previous currency ID exists and whether the tax return status is
' final.
Namespace TaxDependentExpense.Editor
Public Structure State

   Public ReadOnly Property Add As Boolean
   Public ReadOnly Property Edit As Boolean

#Region "New"
   ''' <summary>
   ''' Every value is fixed here; a default State has all four flags False.
   ''' </summary>
   Public Sub New(Add As Boolean,
                  Edit As Boolean,
                  HasPrevCurrencyID As Boolean,
                  TaxReturnStatusID_IsFinal As Boolean)

      Me.Add = Add
      Me.Edit = Edit
      Me._HasPrevCurrencyID = HasPrevCurrencyID
      Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
   End Sub
#End Region

   Private _HasPrevCurrencyID As Boolean
   Public ReadOnly Property HasPrevCurrencyID As Boolean
      Get
         Return _HasPrevCurrencyID
      End Get
   End Property

   Private _TaxReturnStatusID_IsFinal As Boolean
   Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
         Return _TaxReturnStatusID_IsFinal
      End Get
   End Property
End Structure
End Namespace
