' After initialisation, defaults TSJTypeIDComboBox to 1 in two cases: a new record whose return
' has InclSpouse_IsNo set, or a version-1 return.
Namespace TaxAlimony_Paid.Editor


	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods


#Region " Fields "

		Private ReadOnly _cfg As Configuration

#End Region


#Region " Constructors "

		Friend Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region


#Region " Methods (Public) "

		Friend Function PostInitialise() As TELRAREL.Common.Structures.ICustomMethodResult

			With _cfg.Fields
				If .TaxAlimonyID Is Nothing AndAlso .InclSpouse_IsNo Then
					.TSJTypeIDComboBox.SelectedValue = 1
				' Applies to existing records too, so a version-1 return overrides the stored
				' selection.
				ElseIf .VersionNo = 1 Then
					.TSJTypeIDComboBox.SelectedValue = 1
				End If
			End With

			Return New Common.Structures.CustomMethodSuccess

		End Function

#End Region


	End Class


End Namespace
