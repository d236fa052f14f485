' Handles value changes on the account fields of an editing screen by clearing dependent fields,
' marking the bound data as changed and re-evaluating control permissions. Each handler follows
' the same order: it first adjusts dependent controls inside the With block, then sets the
' binder's IsDirty flag, then calls Main_RefreshControlPermissions with the Heuristic interaction
' type, and some handlers finish with RefreshState. The country handler also reloads the
' account-type list for the chosen country from the data layer and then runs a custom method whose
' result can raise an error or show a message. Every handler sends failures through the shared
' _cfg object, and its Finally block calls MainForm.ScreenCriticalError when the abort flag is
' set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace TaxFBAR.Editor

    Public Partial Class BusinessLogic

#Region "Declarations - Private"

#End Region 'Declarations - Private

#Region "EventHandlers - Fields"

        ''' <summary>
        ''' Because the account-type list depends on the country, it is cleared, reloaded or
        ''' disabled, and the four dependent answers are reset, before the shared dirty and
        ''' permission steps run.
        ''' </summary>
        Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The old selection is dropped before the list is rebuilt, so a type from the
                    ' previous country's list is never left selected.
                    .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing
                    If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                        ' With a country chosen, the account-type combo becomes ReadWrite through
                        ' its dependency permission; with none, it becomes Unavailable, and its
                        ' list is not reloaded.
                        .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite

                        ' The selected country is passed as the second argument, so the list holds
                        ' only the account types returned for that country; the result is kept in
                        ' SCREENDATA under this combo's cache item.
                        SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(Nothing, .CountryIDComboBox.SelectedValue, Nothing)
                        ' A failed load stops the handler here, and the catch block below turns
                        ' the failed result into an abort of the screen.
                        If Not SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM)
                        ' The flag is raised only while Initialize fills the combo from the loaded
                        ' rows, with the ID field as the value and the name field as the display
                        ' text, and it is lowered once the fill completes.
                        WFSV.IsSuppressEvents = True
                        .TaxPreferredSavingsAccountTypeIDComboBox.Initialize(SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.Data, TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID, TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME)
                        WFSV.IsSuppressEvents = False

                    Else
                        .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Unavailable
                    End If
                    ' Each Is Nothing and IsNot Nothing pair clears the same field in both
                    ' branches, so any country change, to a value or to none, leaves these four
                    ' answers empty, including the account type a second time after its list is
                    ' filled.
                    If .CountryIDComboBox.SelectedValue Is Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue Is Nothing Then
                        .SIPTypeIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                        .SIPTypeIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue Is Nothing Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue Is Nothing Then
                        .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                    If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                        .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                End With

                ' The binder is marked as changed even when the handler only cleared fields.
                _cfg.DataBinder.IsDirty = True
                ' Permissions are refreshed after the dependent fields are cleared, so they are
                ' judged on the emptied values.
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)
                RefreshState()

                ' This runs after permissions and state are refreshed, so the custom method sees
                ' the new country and the reloaded account-type list.
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateTaxPreferredSavingsAccountTypeID(sender, e)
                ' A result flagged as a screen-data error is thrown, so it reaches the same abort
                ' path as a failed list load.
                If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                ' The message box is reached only when the result was not thrown above, so a
                ' screen-data error never shows this message.
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch exSD As ScreenDataException
                ' Screen-data errors pass their message, parameter text and user message
                ' separately, while any other exception is passed whole.
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The abort check sits in Finally, so the critical-error screen is shown after
                ' either catch sets the flag; a handler that ends normally does not show it.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The With block holds no field steps, so a change here only marks the data dirty and
        ''' re-evaluates permissions, with no RefreshState call.
        ''' </summary>
        Public Sub EarntInterestIncomeYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Fires on every text change, so each keystroke marks the binder dirty and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub HighestPeakBalanceTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same shape as the other text handlers: no dependent fields are cleared, and RefreshState
        ''' is not called.
        ''' </summary>
        Public Sub JointAccountHolderRelationshipTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub JointAccountHolderTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Only the dirty flag and the permission refresh run here, because no field depends on
        ''' this selection in this handler.
        ''' </summary>
        Public Sub LifeInsuranceTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Editing the date directly clears nothing; it only marks the data dirty and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub OpenDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Both checks clear the date, so any change to this answer, including clearing it, empties
        ''' the open date before permissions are refreshed.
        ''' </summary>
        Public Sub OpenedThisYearYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .OpenedThisYearYNAnswerIDComboBox.SelectedValue Is Nothing Then
                        .OpenDateDatePicker.Value = Nothing
                    End If
                    If .OpenedThisYearYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                        .OpenDateDatePicker.Value = Nothing
                    End If
                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)
                ' RefreshState follows the permission refresh here, as in the other handlers that
                ' clear a dependent field.
                RefreshState()

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Nothing is cleared here, even though the medical-answer handler below clears this field
        ''' when its own value changes.
        ''' </summary>
        Public Sub OtherAccountCriteriaYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub OtherAccountMedicalYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Whatever the new medical answer is, the criteria answer is emptied, so the
                    ' user must answer it again.
                    If .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue Is Nothing Then
                        .OtherAccountCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                    If .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                        .OtherAccountCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If
                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)
                ' RefreshState runs because a dependent field was just cleared.
                RefreshState()

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Like the other text handlers, every edit here leaves the binder dirty and re-evaluates
        ''' permissions.
        ''' </summary>
        Public Sub OtherFBARAccountTypeNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Heuristic)

            Catch exSD As ScreenDataException
                _cfg.SetAbortAndClose(exSD, exSD.Message, (exSD).ParameterText, (exSD).UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' As in each handler, abort handling runs only when one of the catch blocks above
                ' has set the flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region 'EventHandlers - Fields

    End Class

End Namespace
