' Holds event hooks for the tax return start editor. PostInitialise and tax year changes both run
' SetTaxYearValues, which derives the proforma and copy flags from the selected year's row and
' then notifies the business logic. Before a save, the user confirms when the proforma answer is
' 2. After a save, the chosen earlier return is copied into the new one.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Start.Editor

	Public Class CustomMethods
		Inherits Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As ICustomMethodResult

			SetTaxYearValues()

			Return New CustomMethodSuccess()

		End Function

		Friend Function TaxYearComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			SetTaxYearValues()
			Return New CustomMethodSuccess()

		End Function

		Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

			' Any answer other than Yes cancels the save.
			If _cfg.Fields.ProformaYNAnswerIDComboBox.SelectedValue = 2 AndAlso MessageBoxHelper.ShowYesNo("Are you sure you don't want to use your Proforma Data?", False) <> DialogResult.Yes Then
				Return New CustomMethodCancel
			End If

			Return New CustomMethodSuccess()

		End Function

		Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult

			With _cfg.Fields
				' The copy runs only after a successful save, when PrevTaxReturnID has no value
				' and a source return is chosen; a failed copy becomes a CustomMethodError.
				If isTabSuccess AndAlso
					Not .PrevTaxReturnID.HasValue AndAlso
					.FromTaxReturnIDComboBox.SelectedValue.HasValue Then
					Dim procResults = RENNONOR.DataLayer.TaxReturn_Copy.Execute(.FromTaxReturnIDComboBox.SelectedValue, Nothing, .TaxReturnID, Nothing)
					If Not procResults.Success Then Return New CustomMethodError(procResults)
				End If

			End With

			Return New CustomMethodSuccess()

		End Function

		Private Sub SetTaxYearValues()

			With _cfg.Fields

				If .TaxYearComboBox.SelectedValue.HasValue Then
					.HasProforma = .TaxYearComboBox.SelectedDataRow.Field(Of Boolean)(TaxYear_AddTaxReturnList.Fields.HASPROFORMA)
					.HasCopyableTaxReturn = .TaxYearComboBox.SelectedDataRow.Field(Of Boolean)(TaxYear_AddTaxReturnList.Fields.HASCOPYABLETAXRETURN)
					' For example, copyable True with proforma False makes IsCopyFromRequired
					' True; if both are True, it is False.
					.IsCopyFromRequired = .HasCopyableTaxReturn AndAlso Not .HasProforma
				Else
					.HasProforma = False
					.HasCopyableTaxReturn = False
					.IsCopyFromRequired = False
				End If

				' Both handlers are called directly with Nothing arguments, so they must not
				' depend on sender or e.
				_cfg.BusinessLogic.HasProforma_TextChanged(Nothing, Nothing)
				_cfg.BusinessLogic.IsCopyFromRequired_TextChanged(Nothing, Nothing)

			End With

		End Sub

	End Class

End Namespace
