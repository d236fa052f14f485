' Read-only record of four flags: add mode, edit mode, whether the record has pro forma data, and
' whether the improvement type is not "other". All four are fixed through the constructor.
Option Strict On

Namespace TaxPropertyImprovement.Editor

  Public Structure State

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasProformaData As Boolean, ByVal ImprovementTypeID_IsNotOther As Boolean)

      _Add = Add
      _Edit = Edit
      _HasProformaData = HasProformaData
      _ImprovementTypeID_IsNotOther = ImprovementTypeID_IsNotOther

    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property ImprovementTypeID_IsNotOther As Boolean

  End Structure

End Namespace
