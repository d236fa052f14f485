' An immutable set of flags describing the editor's mode and the loaded return's conditions, all
' supplied at once through the constructor.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_BFR.Editor
  Public Structure State
    ''' <summary>
    ''' Add and Edit are separate flags, so nothing here stops both being true or both false.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NotFEIE_IsYes As Boolean
    Public ReadOnly Property NotSpouseFEIE_IsYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    ''' <summary>
    ''' Holds the result of a comparison rather than the version number itself.
    ''' </summary>
    Public ReadOnly Property VersionNoEquals1 As Boolean

    ''' <summary>
    ''' The parameters share names with the properties, so Me. is needed to reach the properties in
    ''' the assignments.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasProformaData As Boolean,
                   ByVal InclSpouse_IsNo As Boolean, ByVal IsNotValidNationality As Boolean,
                   ByVal NotFEIE_IsYes As Boolean, ByVal NotSpouseFEIE_IsYes As Boolean,
                   ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)

      Me.Add = Add
      Me.Edit = Edit
      Me.HasProformaData = HasProformaData
      Me.InclSpouse_IsNo = InclSpouse_IsNo
      Me.IsNotValidNationality = IsNotValidNationality
      Me.NotFEIE_IsYes = NotFEIE_IsYes
      Me.NotSpouseFEIE_IsYes = NotSpouseFEIE_IsYes
      Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      Me.VersionNoEquals1 = VersionNoEquals1

    End Sub

  End Structure

End Namespace
