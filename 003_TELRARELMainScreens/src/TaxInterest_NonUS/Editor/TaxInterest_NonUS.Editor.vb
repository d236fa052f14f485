' Defines State, a set of read-only flags describing the editor's mode (add or edit) and the
' conditions of the current record, with all values fixed when the structure is built.
Namespace TaxInterest_NonUS.Editor
    Public Structure State
      Public ReadOnly Property Add As Boolean
      Public ReadOnly Property Edit As Boolean
      Public ReadOnly Property HasProformaData As Boolean
      Public ReadOnly Property InclSpouse_IsNo As Boolean
      Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Public ReadOnly Property VersionNoEquals1 As Boolean
      
      ''' <summary>
      ''' Read-only auto-properties can be assigned only in this constructor, so any change in
      ''' conditions needs a new State value.
      ''' </summary>
      Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasProformaData = HasProformaData
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
      End Sub
    End Structure
End Namespace
