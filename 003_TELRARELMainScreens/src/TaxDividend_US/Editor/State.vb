' Holds a fixed set of six flags that describe the editor's situation, such as adding or editing,
' proforma data, the spouse flag, a final return status and whether the version number equals 1.
' Every value is set in the constructor and read-only afterwards.
Namespace TaxDividend_US.Editor
Public Structure State

    Public Sub New(ByVal Add As Boolean, _
                        ByVal Edit As Boolean, _
                        ByVal HasProformaData As Boolean, _
                        ByVal InclSpouse_IsNo As Boolean, _
                        ByVal TaxReturnStatusID_IsFinal As Boolean, _
                        ByVal VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasProformaData = HasProformaData
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
    End Sub

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasProformaData As Boolean

    Public ReadOnly Property InclSpouse_IsNo As Boolean

    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public ReadOnly Property VersionNoEquals1 As Boolean

End Structure
End Namespace
