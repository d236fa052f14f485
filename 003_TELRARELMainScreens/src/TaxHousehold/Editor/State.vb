' Holds eight boolean flags describing the editor's current mode and data conditions. The flags
' are set only through the constructor and exposed as read-only properties, so a State cannot
' change once it has been built. Because it is a Structure, each copy is independent, and its
' default value has every flag False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxHousehold.Editor

	Public Structure State

		''' <summary>
		''' The arguments map one-to-one, in order, onto the properties of the same names.
		''' </summary>
		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasProformaData As Boolean, ByVal HouseholdDaysNot0OrGreaterThan364 As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxRelationshipID_IsNotOther As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasProformaData = HasProformaData
			Me.HouseholdDaysNot0OrGreaterThan364 = HouseholdDaysNot0OrGreaterThan364
			Me.InclSpouse_IsNo = InclSpouse_IsNo
			Me.TaxRelationshipID_IsNotOther = TaxRelationshipID_IsNotOther
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.VersionNoEquals1 = VersionNoEquals1
		End Sub


		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasProformaData As Boolean
		Public ReadOnly Property HouseholdDaysNot0OrGreaterThan364 As Boolean
		Public ReadOnly Property InclSpouse_IsNo As Boolean
		Public ReadOnly Property TaxRelationshipID_IsNotOther As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property VersionNoEquals1 As Boolean

	End Structure

End Namespace
