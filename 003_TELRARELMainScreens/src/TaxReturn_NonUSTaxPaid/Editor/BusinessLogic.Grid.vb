' Screen logic for the grid of non-US tax payments on one tax return. RefreshGrids_MainTab
' initialises the grid on first use, recomputes its state permission through RefreshState_Grid and
' rebinds it when needed. A double-click on a row is routed to Grid_ButtonClick, which opens the
' payment editor dialog for that row and reloads data after the dialog closes.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic

    Public Sub RefreshGrids_MainTab(sender As System.Object, e As System.EventArgs)
        ' The grid is initialised only once; later calls reuse it.
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        _cfg.BusinessLogic.RefreshState_Grid()

        ' The grid is rebound when the screen is not initialised yet, the grid is dirty or its
        ' data is not valid; any one of these is enough. After a save, IsInitialised is set to
        ' False, which forces this rebind.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Edit
        End If

    End Sub


    Public Sub RefreshState_Grid()

        Try

            With _cfg.Fields

                Dim gridState As State = GetState()

                ' The state permission is reset first, so a Deny from an earlier call does not
                ' stay once the condition no longer holds.
                .Grid.ControlPermissions.ResetState()

                If gridState.HasNoTaxPayment_NonUS Then
                    .Grid.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If

            End With

        Catch ex As Common.Structures.ScreenDataException
            ' Both catches only record the abort; the Finally block then reports it to the main
            ' form.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

	Public Sub Grid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

		With _cfg.Fields

			' Only the edit button is handled; any other button name does nothing.
			Select Case buttonName

			Case "GRID_EDITTAXPAYMENT_NONUSBUTTON"

				' A row with no TaxPaymentID has nothing to edit, so no dialog opens.
				If row.Value(Fields.Grid_Columns.TaxPaymentID) IsNot Nothing Then
					Dim screenResult = RalnoRo.WinForms.Base.App.MainForm _
						.OpenDialog(GetType(TaxPayment_NonUS.Editor.Configuration), New TaxPayment_NonUS.Editor.SpawnParameters With
																		{.TaxPaymentID = row.Value(Fields.Grid_Columns.TaxPaymentID)})

					' With unsaved answers only the grid is reloaded, so they are kept; otherwise
					' the whole screen is, as after the add button.
					If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
						If _cfg.DataBinder.IsDirty Then
							_cfg.DataBinder.Refresh_Grid()
						Else
							_cfg.Refresh()
						End If
					End If
				End If

			End Select

		End With

	End Sub


	Friend Sub Grid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

		With _cfg.Fields

			' This permission check is the only gate on the double-click path, because
			' Grid_ButtonClick does not check permissions itself. The button must be Edit, or View
			' when it is neither a data action nor modal.
			If Fields.Grid_Columns.EditTaxPayment_NonUSButton.ControlPermissions. _
				CurrentPermissionType = PermissionType.Edit OrElse
			   (Fields.Grid_Columns.EditTaxPayment_NonUSButton.ControlPermissions. _
					CurrentPermissionType = PermissionType.View AndAlso
			   Not Fields.Grid_Columns.EditTaxPayment_NonUSButton.IsDataAction AndAlso
			   Not Fields.Grid_Columns.EditTaxPayment_NonUSButton.ControlPermissions.IsModal) Then

				Grid_ButtonClick(sender, "GRID_EDITTAXPAYMENT_NONUSBUTTON", row)

			End If

		End With
	End Sub

End Class
End Namespace
