' An immutable snapshot of four flags built by BusinessLogic.GetState and read by RefreshState to
' set state permissions. The read-only properties can be set only in the constructor. A default
' State has every flag False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxReturn_TermsConsent.Editor

	Public Structure State

#Region "Properties"

		Public ReadOnly Property Add() As Boolean

		Public ReadOnly Property Edit() As Boolean

		Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean

		Public ReadOnly Property VersionNo_LessThan3() As Boolean

#End Region

#Region "Constructor"

		''' <summary>
		''' Set once here; RefreshState takes a new snapshot each time instead of changing this one.
		''' </summary>
		Public Sub New(Add As Boolean, Edit As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_LessThan3 As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.VersionNo_LessThan3 = VersionNo_LessThan3
		End Sub

#End Region

	End Structure

End Namespace
