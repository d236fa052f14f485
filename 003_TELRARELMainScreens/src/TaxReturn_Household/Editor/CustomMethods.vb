Option Explicit On
Option Strict Off

Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Household.Editor

	''' <summary>
	''' Do not make changes to this class. Any custom code required should be added to the Custom class.
	''' </summary>
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Private Properties "
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
		Friend Sub New(config As Configuration)

			MyBase.New()
			_cfg = config

		End Sub
#End Region

#Region " Methods : Public"
		''' <summary>
		''' Decides before each save whether the dialog stays open: a selected answer value of 1
		''' keeps it open and reloads it, and any other value, or none, closes it with OK.
		''' </summary>
		Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
			If _cfg.Fields.HouseholdYNAnswerIDComboBox.SelectedValue = 1 Then
				_cfg.IsCloseOnSave = False
			Else
				_cfg.IsCloseOnSave = True
			End If
			Return New CustomMethodSuccess
		End Function
#End Region

	End Class

End Namespace
