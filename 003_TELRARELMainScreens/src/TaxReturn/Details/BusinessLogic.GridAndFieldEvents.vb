' Handles user events on the tax return details screen: a click and a double-click on two grids, a
' filter combo change, and edits to notes, status, quantity and yes/no fields. Most field edits
' follow one pattern. They mark the data binder dirty so the change counts as unsaved, then
' refresh control permissions for their tab group, Main or Filing. The capital gain and FBAR
' yes/no combos also call RefreshState. Every Public handler wraps its work in the same Try block,
' which records failures on _cfg and hands the screen to MainForm.ScreenCriticalError once
' _cfg.IsAbortAndClose is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace TaxReturn.Details
    Partial Public Class BusinessLogic

#Region " ProcessState "

#End Region


#Region "Completion and Navigation"

#End Region


#Region "Field Control Events"



        ''' <summary>
        ''' Shows the stored error text for a complexity grid row when the user clicks that row's
        ''' error button cell. Clicks on any other column, or on rows whose error flag is false, do
        ''' nothing.
        ''' </summary>
        Friend Sub TaxReturnComplexityGrid_RowClick(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim ui As Fields = _cfg.Fields
            ' AndAlso means the row's error flag is read and passed through CBool only after the
            ' column matches. A click on the error button of a row whose flag is True opens a
            ' message. The same click on a row flagged False is ignored.
            If column.Equals(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(ui.TaxReturnComplexityGrid_Columns.COLUMN_ERRORFLAG)) Then

                ' When the error text is empty, a fixed fallback message is shown instead, so the
                ' user never gets a blank message box.
                If row.Value(ui.TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(ui.TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If

            End If
        End Sub


        ''' <summary>
        ''' Treats a double-click on a window screen grid row as a click on that row's edit client
        ''' button, but only when the button's permissions allow it.
        ''' </summary>
        Friend Sub TaxReturn_WinScreenGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Dim ui As Fields = _cfg.Fields

            'edit is the default action if not disabled by config business rule and will need to edit OR not and edit can be triggered via double clicked.
            If ui.TaxReturn_WinScreenGrid_Columns.EditTaxReturn_ClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledForEveryoneExceptPermissionEditRenderHidden OrElse (ui.TaxReturn_WinScreenGrid_Columns.EditTaxReturn_ClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledVisibleToEveryone AndAlso Not ui.TaxReturn_WinScreenGrid_Columns.EditTaxReturn_ClientButton.IsDataAction AndAlso Not ui.TaxReturn_WinScreenGrid_Columns.EditTaxReturn_ClientButton.ControlPermissions.IsModal) Then
                ' The edit runs in two cases. The first is permission type
                ' EnabledForEveryoneExceptPermissionEditRenderHidden on its own. The second is
                ' EnabledVisibleToEveryone when the button is neither a data action nor modal; for
                ' example, a visible-to-everyone button with IsDataAction set is skipped. Passing
                ' the button name routes the call into TaxReturn_WinScreenGrid_ButtonClick exactly
                ' as a button click would, so the edit logic stays in one place.
                TaxReturn_WinScreenGrid_ButtonClick(sender, "TAXRETURN_WINSCREENGRID_EDITTAXRETURN_CLIENTBUTTON", row)
            End If
        End Sub


        ''' <summary>
        ''' Reloads the window screen grids whenever the question filter selection changes.
        ''' </summary>
        Public Sub TaxReturn_WinScreen_QuestionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.TabFilterEventTally.Increment() 'disable events that look for controls on a sub screen or tab that is not the current one
                ' The cached grid item is cleared while the tally is raised, so any handlers fired
                ' by the reset skip controls that are not on the current tab. The grid refresh
                ' runs only after the tally has been lowered again.
                TaxReturn_WinScreenGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement() 'enable events that look for controls on a sub screen or tab that is not the current one
                _cfg.BusinessLogic.RefreshGrids_TaxReturn_WinScreenTab(sender, e)
            Catch ex As ScreenDataException
                ' Screen data errors pass their message, parameter text and user-facing message to
                ' SetAbortAndClose. Any other exception goes through the single-argument overload.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The flag is checked in Finally, so it is acted on whether the catches above set
                ' it or code inside the Try did.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Records an edit to the return version text and re-evaluates Main tab permissions, using
        ''' the same error handling as the filter handler.
        ''' </summary>
        Public Sub CCHReturnVersionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                ' The dirty flag is set before the permission refresh, so the edit stays recorded
                ' as unsaved even if the refresh throws.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles a change to the FF eligibility review status by adjusting the dependent front
        ''' load review status, then flagging the screen and refreshing Main tab permissions.
        ''' </summary>
        Public Sub FFEligibilityReviewStatusIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
					If Not .FFEligibilityReviewStatusIDComboBox.SelectedValue.HasValue Then
						.FrontLoadReviewStatusIDComboBox.SelectedValue = Nothing
					End If
					If .FFEligibilityReviewStatusIDComboBox.SelectedValue.HasValue Then
						.FrontLoadReviewStatusIDComboBox.SelectedValue = Nothing
					End If

                    ' By this point the front load review status selection has been set to
                    ' Nothing, so the dirty flag and the permission refresh both reflect that
                    ' reset.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A front loader change only marks the screen dirty and refreshes Main tab permissions; no
        ''' dependent field is touched.
        ''' </summary>
        Public Sub FrontLoaderUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A front load review status change follows the same Main tab pattern. Note that the FF
        ''' eligibility handler also sets this combo, which may raise this event in turn.
        ''' </summary>
        Public Sub FrontLoadReviewStatusIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Missing info notes edits mark the screen dirty and refresh Main tab permissions.
        ''' </summary>
        Public Sub MissingInfoNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Tax return notes edits follow the same dirty-then-refresh pattern on the Main tab.
        ''' </summary>
        Public Sub TaxReturnNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Capital gain quantity belongs to the Filing tab group, so this handler refreshes Filing
        ''' permissions rather than Main.
        ''' </summary>
        Public Sub CapitalGainQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A capital gain yes/no change sets the quantity text box value to Nothing, then marks the
        ''' screen dirty, refreshes Filing permissions and calls RefreshState.
        ''' </summary>
        Public Sub CapitalGainYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
					If Not .CapitalGainYNAnswerIDComboBox.SelectedValue.HasValue Then
						.CapitalGainQtyTextBox.Value = Nothing
					End If
					If .CapitalGainYNAnswerIDComboBox.SelectedValue.HasValue Then
						.CapitalGainQtyTextBox.Value = Nothing
					End If

                    _cfg.DataBinder.IsDirty = True
                    Filing_RefreshControlPermissions()
                    ' Only the two yes/no combos call RefreshState. The quantity and notes
                    ' handlers stop after the permission refresh, so a new field whose change
                    ' affects overall screen state needs this extra call.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Child tax credit notes edits mark the screen dirty and refresh Filing tab permissions.
        ''' </summary>
        Public Sub ChildTaxCreditNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A child tax credit status change marks the screen dirty and refreshes Filing
        ''' permissions, without clearing any related field.
        ''' </summary>
        Public Sub ChildTaxCreditStatusIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' FBAR quantity edits mark the screen dirty and refresh Filing tab permissions.
        ''' </summary>
        Public Sub FBARQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors the capital gain yes/no handler. It sets the FBAR quantity value to Nothing,
        ''' marks the screen dirty, refreshes Filing permissions and then calls RefreshState.
        ''' </summary>
        Public Sub FBARYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
					If Not .FBARYNAnswerIDComboBox.SelectedValue.HasValue Then
						.FBARQtyTextBox.Value = Nothing
					End If
					If .FBARYNAnswerIDComboBox.SelectedValue.HasValue Then
						.FBARQtyTextBox.Value = Nothing
					End If

                    _cfg.DataBinder.IsDirty = True
                    Filing_RefreshControlPermissions()
                    ' RefreshState runs last, after the quantity reset and the permission refresh
                    ' have both been applied.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Filing notes edits use the same Filing tab pattern of dirty flag, permission refresh and
        ''' shared error handling.
        ''' </summary>
        Public Sub FilingNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim ui As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

    End Class
End Namespace
