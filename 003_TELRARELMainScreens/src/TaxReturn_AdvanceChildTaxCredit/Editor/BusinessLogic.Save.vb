' Saves the advance child tax credit editor only when its save button is enabled. The data
' binder's pre-save check runs first, then the custom pre-save method, then the binder save. After
' a successful save the dialog either closes with OK, reloads on the same tax return, or resets,
' depending on the configuration flags.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Partial Public Class BusinessLogic

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim okToClose = True

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
                AndAlso _cfg.DataBinder.Main_PreSave() Then

                    ' A failing or throwing custom pre-save method stops the save before anything
                    ' is written; a failure shows its user message only when it has one.
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            End If
                            Exit Sub
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try

                    Dim ok = _cfg.DataBinder.Main_Save()

                    If ok And okToClose Then
                        If _cfg.IsCloseOnSave Then
                            DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False

                                ' Copies the current TaxReturnID into the spawn parameters so the
                                ' refresh reloads that record.
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    If ok And okToClose Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If
            End With

        End Sub

    End Class

End Namespace
