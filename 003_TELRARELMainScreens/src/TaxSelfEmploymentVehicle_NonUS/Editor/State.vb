' Immutable value holding three flags, add mode, edit mode and whether proforma data exists, all
' set only through its constructor.
Namespace TaxSelfEmploymentVehicle_NonUS.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasProformaData As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean)
        _Add = Add
        _Edit = Edit
        _HasProformaData = HasProformaData
    End Sub

End Structure
End Namespace
