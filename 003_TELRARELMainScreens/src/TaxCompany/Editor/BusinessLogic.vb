' Runs the editor screen for one tax company record. It reacts to shortcut keys and to edits in a
' chain of dependent yes/no questions, and handles save, cancel and delete. Each combo handler
' follows the same steps: clear the answers that depend on it, look up a yes/no flag for the new
' selection, update the "*" on the next question's caption, mark the data binder dirty, recompute
' button permissions, then rebuild the State snapshot that makes questions read-only. All shared
' data lives in the injected configuration: its Fields, DataBinder and permission objects. Every
' handler sends failures to SetAbortAndClose and checks IsAbortAndClose in its Finally block.
Imports System.ComponentModel
Imports System.Configuration
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Newtonsoft.Json
Imports Telerik.WinControls

Namespace TaxCompany.Editor

''' <summary>
''' Holds no screen data of its own beyond the last State snapshot. Every field, binder and dialog
''' it touches is reached through the configuration passed to the constructor.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared with the form. It supplies Fields (controls and flag values),
    ''' DataBinder (dirty flag, save and delete), the dialog form and the abort/close bookkeeping.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Last snapshot built by GetState. It is replaced on each RefreshState call and stays Nothing
    ''' until the first call.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only view of the latest snapshot for other code in the assembly. It reflects the
    ''' controls only as of the last RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Keeps a reference to the configuration; no control or binder is touched until a handler
    ''' runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts onto navigation and the main Save/Cancel actions. Keys
    ''' not listed fall through without effect. The Alt tests parse as e.Alt And (KeyCode = key), so
    ''' both must hold.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                ' F7 => Move to the next control
                If e.KeyCode = Keys.F7 Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ' F8 => Move to the previous control
                ElseIf e.KeyCode = Keys.F8 Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ' F12 => Highlight the Main Save Button
                ElseIf e.KeyCode = Keys.F12 Then

                    .Fields.MainSaveButton.Highlight()

                    ' Alt + S => Main Save Button
                ElseIf e.Alt And e.KeyCode = Keys.S Then

                    ' The shortcut is ignored unless Save is currently enabled, so Alt+S cannot
                    ' save an invalid or unchanged record even though MainSaveButton_Click checks
                    ' again.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                        ' Selecting the button first moves focus off the control being edited
                        ' before the save logic runs, as a mouse click would.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                    Else

                        Return

                    End If

                    ' F11 => Highlight the Main Cancel Button
                ElseIf e.KeyCode = Keys.F11 Then

                    .Fields.MainCancelButton.Highlight()

                    ' Alt + C => Main Cancel Button
                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    ' Cancel is enabled unconditionally by Main_RefreshControlPermissions, so this
                    ' guard only matters if some other permission source disables it.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                        ' CancelButton_Click closes the dialog without asking about unsaved
                        ' changes.
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    Else

                        Return

                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' ScreenDataException carries its own message, parameter text and user-facing message,
            ' which are passed on; the generic branch below has none of these and passes Nothing
            ' instead.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "KeyDown")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "KeyDown")
        Finally
            ' Runs whether or not this call threw. Because the flag lives on the shared
            ' configuration, an abort recorded by an earlier step is also escalated here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#Region " Main: Control-Level Subs "

    ''' <summary>
    ''' No state rule depends on the company name, so only dirtiness and the Save/Delete permissions
    ''' are refreshed; RefreshState is not needed. Main_IsValid does require a non-Nothing value, so
    ''' clearing the name disables Save.
    ''' </summary>
    Public Sub CompanyNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompanyNameTextBox_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompanyNameTextBox_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' CompanyQuestionnaire is at the end of the dependency chain: nothing is cleared and no flag
    ''' is derived from it.
    ''' </summary>
    Public Sub CompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Any change to this answer, including clearing it, invalidates the Extension and TreatAsFDE
    ''' answers that follow it. Both are emptied before the new flag is computed.
    ''' </summary>
    Public Sub CompleteBeforeApril15YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' Each Nothing / IsNot Nothing pair below clears the same target, so the dependent
                ' combo is emptied whatever the new selection is.
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .ExtensionYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .ExtensionYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    ' Reads the ISNO column of the YNAnswer row for the selected ID through the
                    ' data layer. The flag then decides whether Extension is mandatory. An empty
                    ' selection leaves the flag False, so Extension becomes optional.
                    .CompleteBeforeApril15_IsNo =
                        RENNONOR.DataLayer.YNAnswer.Get(False, .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue, False, Nothing) _
                            .GetSingleValue(Of Boolean) _
                            (YNAnswer.Fields.ISNO, True)
                Else
                    .CompleteBeforeApril15_IsNo = False
                End If
                ' Called directly so the Extension caption's "*" tracks the flag just set.
                CompleteBeforeApril15_IsNo_TextChanged(sender, e)

                ' The flag must be set before this point, because Main_IsValid, called from
                ' Main_RefreshControlPermissions, reads it to decide whether Extension is
                ' required.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompleteBeforeApril15YNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompleteBeforeApril15YNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Changing ContinueToFile resets the two answers below it, CompanyQuestionnaire and
    ''' CompleteBeforeApril15, and recomputes whether CompleteBeforeApril15 is mandatory.
    ''' </summary>
    Public Sub ContinueToFileYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If .ContinueToFileYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ContinueToFileYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ContinueToFileYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ContinueToFileYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ContinueToFileYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    ' Example: picking an answer whose ISNO is True sets ContinueToFile_IsNo.
                    ' Main_IsValid then returns False until CompleteBeforeApril15 is answered
                    ' again, and that answer was just cleared above, so Save stays disabled until
                    ' the user re-answers it.
                    .ContinueToFile_IsNo =
                        RENNONOR.DataLayer.YNAnswer.Get(False, .ContinueToFileYNAnswerIDComboBox.SelectedValue, False, Nothing) _
                            .GetSingleValue(Of Boolean) _
                            (YNAnswer.Fields.ISNO, True)
                Else
                    .ContinueToFile_IsNo = False
                End If
                ' Updates the "*" on the CompleteBeforeApril15 caption to match the new flag.
                ContinueToFile_IsNo_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ContinueToFileYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ContinueToFileYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Country is the root of the question chain. Its lookup decides whether the company has a
    ''' social security agreement, which in turn gates Ownership100Percent and, through
    ''' RefreshState, the questions below it.
    ''' </summary>
    Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' CompanyQuestionnaire is emptied on every country change, whether a country was
                ' chosen or cleared.
                If .CountryIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .CountryIDComboBox.SelectedValue IsNot Nothing Then
                    ' Reads the Country row for the selected ID through the data layer and takes
                    ' its agreement column. No country means no agreement, and GetState then
                    ' reports HasNoTaxCompanySocialSecurityAgreement.
                    .HasTaxCompanySocialSecurityAgreement =
                        RENNONOR.DataLayer.Country.Get(.CountryIDComboBox.SelectedValue, False, False, False, Nothing) _
                            .GetSingleValue(Of Boolean) _
                            (Common.DAL.Silos.Country.Fields.HASTAXCOMPANYSOCIALSECURITYAGREEMENT, True)
                Else
                    .HasTaxCompanySocialSecurityAgreement = False
                End If
                ' This interlock also clears Ownership100Percent, so the clearing cascades one
                ' level further than the lines above.
                HasTaxCompanySocialSecurityAgreement_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CountryIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CountryIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Extension has no derived flag; changing it only resets CompanyQuestionnaire and TreatAsFDE,
    ''' whose enablement GetState derives partly from the Extension answer.
    ''' </summary>
    Public Sub ExtensionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If .ExtensionYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ExtensionYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ExtensionYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .ExtensionYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ExtensionYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ExtensionYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Changing the Form 5471 answer resets the questionnaire, ContinueToFile and TreatAsFDE
    ''' answers. It then recomputes whether ContinueToFile is mandatory from the ISYES column of the
    ''' selected Form5471FiledType row.
    ''' </summary>
    Public Sub Form5471FiledTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing Then
                    .ContinueToFileYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ContinueToFileYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .TreatAsFDEYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Form5471FiledTypeIDComboBox.SelectedValue IsNot Nothing Then
                    ' Uses the Form5471FiledType table, not YNAnswer, so its flag comes from that
                    ' table's own ISYES column.
                    .Form5471FiledType_IsYes =
                        RENNONOR.DataLayer.Form5471FiledType.Get(.Form5471FiledTypeIDComboBox.SelectedValue, Nothing) _
                            .GetSingleValue(Of Boolean) _
                            (Form5471FiledType.Fields.ISYES, True)
                Else
                    .Form5471FiledType_IsYes = False
                End If
                Form5471FiledType_IsYes_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Form5471FiledTypeIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Form5471FiledTypeIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Changing Ownership100Percent resets CompanyQuestionnaire and the Form 5471 answer. It
    ''' recomputes Ownership100Percent_IsYes, which makes the Form 5471 question mandatory in
    ''' Main_IsValid when True.
    ''' </summary>
    Public Sub Ownership100PercentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If .Ownership100PercentYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Ownership100PercentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .Ownership100PercentYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .Form5471FiledTypeIDComboBox.SelectedValue = Nothing
                End If
                If .Ownership100PercentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .Form5471FiledTypeIDComboBox.SelectedValue = Nothing
                End If
                If .Ownership100PercentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    ' Reads ISYES, where the CompleteBeforeApril15 and ContinueToFile lookups read
                    ' ISNO, so here a "yes" answer is what makes the next question required.
                    .Ownership100Percent_IsYes =
                        RENNONOR.DataLayer.YNAnswer.Get(False, .Ownership100PercentYNAnswerIDComboBox.SelectedValue, False, Nothing) _
                            .GetSingleValue(Of Boolean) _
                            (YNAnswer.Fields.ISYES, True)
                Else
                    .Ownership100Percent_IsYes = False
                End If
                Ownership100Percent_IsYes_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Ownership100PercentYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Ownership100PercentYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Emptying TreatAsFDE empties CompanyQuestionnaire; choosing a value leaves it alone.
    ''' RefreshState is not called, so read-only states stay as last computed.
    ''' </summary>
    Public Sub TreatAsFDEYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' Unlike the other handlers, this clear happens only when the value becomes
                ' Nothing.
                If .TreatAsFDEYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "TreatAsFDEYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "TreatAsFDEYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Main: Interlock Subs "

    ''' <summary>
    ''' The interlock subs mirror Main_IsValid: each appends " *" to a dependent question's caption
    ''' exactly when Main_IsValid requires that question.
    ''' </summary>
    Public Sub CompleteBeforeApril15_IsNo_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Example: CompleteBeforeApril15_IsNo = True gives "Extension in Place?: *", and
                ' Main_IsValid returns False while Extension is empty.
                Select Case .CompleteBeforeApril15_IsNo
                    Case True
                        .ExtensionYNAnswerIDComboBox_Label.Caption = "Extension in Place?: *"
                    Case Else
                        .ExtensionYNAnswerIDComboBox_Label.Caption = "Extension in Place?: "
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompleteBeforeApril15_IsNo_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "CompleteBeforeApril15_IsNo_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When ContinueToFile_IsNo is True, CompleteBeforeApril15 is required, so its caption gets the
    ''' "*".
    ''' </summary>
    Public Sub ContinueToFile_IsNo_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                Select Case .ContinueToFile_IsNo
                    Case True
                        .CompleteBeforeApril15YNAnswerIDComboBox_Label.Caption = "Complete Before April 15th?: *"
                    Case Else
                        .CompleteBeforeApril15YNAnswerIDComboBox_Label.Caption = "Complete Before April 15th?: "
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ContinueToFile_IsNo_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "ContinueToFile_IsNo_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When Form5471FiledType_IsYes is True, ContinueToFile is required, so its caption gets the
    ''' "*".
    ''' </summary>
    Public Sub Form5471FiledType_IsYes_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                Select Case .Form5471FiledType_IsYes
                    Case True
                        .ContinueToFileYNAnswerIDComboBox_Label.Caption = "Continue to File?: *"
                    Case Else
                        .ContinueToFileYNAnswerIDComboBox_Label.Caption = "Continue to File?: "
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Form5471FiledType_IsYes_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Form5471FiledType_IsYes_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Marks Ownership100Percent as required when the chosen country has the agreement. Its
    ''' selection is then cleared in either case.
    ''' </summary>
    Public Sub HasTaxCompanySocialSecurityAgreement_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                Select Case .HasTaxCompanySocialSecurityAgreement
                    Case True
                        .Ownership100PercentYNAnswerIDComboBox_Label.Caption = "Ownership 100%?: *"
                    Case Else
                        .Ownership100PercentYNAnswerIDComboBox_Label.Caption = "Ownership 100%?: "
                End Select
                ' The two single-line Ifs together cover both True and False, so the
                ' Ownership100Percent answer is always emptied when this runs.
                If Not .HasTaxCompanySocialSecurityAgreement Then _
                    .Ownership100PercentYNAnswerIDComboBox.SelectedValue = Nothing
                If .HasTaxCompanySocialSecurityAgreement = True Then _
                    .Ownership100PercentYNAnswerIDComboBox.SelectedValue = Nothing
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "HasTaxCompanySocialSecurityAgreement_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "HasTaxCompanySocialSecurityAgreement_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When Ownership100Percent_IsYes is True, the Form 5471 question is required, so its caption
    ''' gets the "*".
    ''' </summary>
    Public Sub Ownership100Percent_IsYes_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                Select Case .Ownership100Percent_IsYes
                    Case True
                        .Form5471FiledTypeIDComboBox_Label.Caption = "Previously Filed Form 5471?: *"
                    Case Else
                        .Form5471FiledTypeIDComboBox_Label.Caption = "Previously Filed Form 5471?: "
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Ownership100Percent_IsYes_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "Ownership100Percent_IsYes_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Main: Refresh Permissions, ScreenIsValid, and Get State "

    ''' <summary>
    ''' Sets the modal permission of the three main buttons from the dirty flag, validity and
    ''' whether a record ID exists. Read-only rules for individual questions are handled separately
    ''' by RefreshState.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)

        Static previousIsDirty As Boolean

        With _cfg.Fields
            ' Validity is computed once up front so the Save decision below uses a single
            ' consistent result.
            Dim wasDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim wasValid As Boolean = True

            If Not Main_IsValid() Then wasValid = False

            If wasDirty <> previousIsDirty Then previousIsDirty = wasDirty

            ' Save needs both: unchanged data cannot be saved, and neither can data that fails
            ' Main_IsValid. Example: dirty but no country gives Disabled.
            If wasDirty AndAlso wasValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' A clean screen shows the button's default caption. Once edits exist, the caption
            ' becomes "&Cancel", where the ampersand makes C the access key, matching the Alt+C
            ' handling in KeyDown.
            If Not wasDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays available in every state so the dialog can always be left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            ' A record with no TaxCompanyID has not been stored yet, so there is nothing to
            ' delete.
            If .TaxCompanyID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns False on the first missing required value; True means every unconditional and
    ''' conditional requirement holds. Required always: TaxReturnID, company name, country. The
    ''' others are required only when the matching flag is True, which is the same rule shown by the
    ''' "*" captions.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            ' TaxReturnID is not edited on this screen, so a missing parent return makes the
            ' record unsaveable whatever the user enters.
            If .TaxReturnID Is Nothing Then
                Return False
            ElseIf .CompanyNameTextBox.Value Is Nothing Then
                Return False
            Else
                ' The conditional checks before and after the country test all return False, so
                ' their order does not change the result, only which check fails first.
                Select Case .ContinueToFile_IsNo
                    Case True
                        If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                End Select
                Select Case .Form5471FiledType_IsYes
                    Case True
                        If .ContinueToFileYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                End Select
                ' The remaining rules sit under the country test, and so run only after a country
                ' is chosen, since the agreement flag comes from the country lookup.
                If .CountryIDComboBox.SelectedValue Is Nothing Then
                    Return False
                Else
                    Select Case .CompleteBeforeApril15_IsNo
                        Case True
                            If .ExtensionYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                    End Select
                    Select Case .Ownership100Percent_IsYes
                        Case True
                            If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing Then Return False
                    End Select
                    Select Case .HasTaxCompanySocialSecurityAgreement
                        Case True
                            If .Ownership100PercentYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False
                    End Select
                    ' Reached only when every flag-dependent requirement above is met. Example:
                    ' agreement True, Ownership "yes", Form 5471 chosen, all other flags False,
                    ' gives True.
                    Return True
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' Builds a snapshot of the conditions that decide which questions are read-only. Most
    ''' answer-based conditions read the combo's SelectedDataRow columns, not the flag fields. The
    ''' agreement condition instead reads the HasTaxCompanySocialSecurityAgreement flag.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields

            ' This and state_HasTaxCompanyID below are complements of the same test; State
            ' receives both.
            Dim state_HasNoTaxCompanyID As Boolean = .TaxCompanyID Is Nothing
            Dim state_CompleteBeforeApril15YNAnswerID_IsNotNo As Boolean

            ' True when nothing is selected or the selected row's ISNO is not exactly True. The
            ' OrElse short-circuit keeps SelectedDataRow from being read when there is no
            ' selection.
            If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                    Not GeneralHelpers.ExactMatch(
                        .CompleteBeforeApril15YNAnswerIDComboBox.SelectedDataRow _
                            .Field(Of Boolean)(YNAnswer.Fields.ISNO), True) Then

                state_CompleteBeforeApril15YNAnswerID_IsNotNo = True

            End If

            Dim state_ContinueToFileYNAnswerID_IsNotNo As Boolean

            ' Same test for ContinueToFile: empty or not "no" means CompleteBeforeApril15 will be
            ' made read-only.
            If .ContinueToFileYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                    Not GeneralHelpers.ExactMatch(
                        .ContinueToFileYNAnswerIDComboBox.SelectedDataRow _
                            .Field(Of Boolean)(YNAnswer.Fields.ISNO), True) Then

                state_ContinueToFileYNAnswerID_IsNotNo = True

            End If

            Dim state_HasTaxCompanyID As Boolean = .TaxCompanyID IsNot Nothing

            Dim state_Form5471FiledTypeID_IsNotYes As Boolean

            ' Uses the Form5471FiledType ISYES column: empty or not "yes" means ContinueToFile
            ' will be made read-only.
            If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing OrElse
                    Not GeneralHelpers.ExactMatch(
                        .Form5471FiledTypeIDComboBox.SelectedDataRow _
                            .Field(Of Boolean)(Form5471FiledType.Fields.ISYES), True) Then

                state_Form5471FiledTypeID_IsNotYes = True

            End If

            Dim state_HasNoCountryID As Boolean = .CountryIDComboBox.SelectedValue Is Nothing

            ' ExactMatch against False, so this is True only when the flag is exactly False.
            Dim state_HasNoTaxCompanySocialSecurityAgreement As Boolean =
                GeneralHelpers.ExactMatch(.HasTaxCompanySocialSecurityAgreement, False)


            Dim state_IsCompanyQuestionnaireYNAnswerIDDisabled As Boolean

            ' The questionnaire is disabled only when all of these hold: agreement True; Ownership
            ' not "no"; ContinueToFile not "yes"; Extension not "no"; Form 5471 not "no". Example:
            ' agreement True with Ownership answered "no" fails the second test, so the
            ' questionnaire stays editable unless no country is set.
            If GeneralHelpers.ExactMatch(.HasTaxCompanySocialSecurityAgreement, True) AndAlso
               (.Ownership100PercentYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                   Not GeneralHelpers.ExactMatch(.Ownership100PercentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(
                       YNAnswer.Fields.ISNO), True)) AndAlso
               (.ContinueToFileYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                   Not GeneralHelpers.ExactMatch(.ContinueToFileYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(
                       YNAnswer.Fields.ISYES), True)) AndAlso
               (.ExtensionYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                   Not GeneralHelpers.ExactMatch(.ExtensionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(
                       YNAnswer.Fields.ISNO), True)) AndAlso
               (.Form5471FiledTypeIDComboBox.SelectedValue Is Nothing OrElse
                   Not GeneralHelpers.ExactMatch(.Form5471FiledTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(
                       Form5471FiledType.Fields.ISNO), True)) Then

                state_IsCompanyQuestionnaireYNAnswerIDDisabled = True

            End If

            Dim state_IsTreatAsFDEYNAnswerIDDisabled As Boolean

            ' First branch: a Form 5471 answer of "no" leaves TreatAsFDE enabled (False)
            ' regardless of the later answers.
            If .Form5471FiledTypeIDComboBox.SelectedValue Is Nothing OrElse Not _
                       GeneralHelpers.ExactMatch(.Form5471FiledTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(
                           Form5471FiledType.Fields.ISNO), True) Then
                ' Second branch: a CompleteBeforeApril15 answer of "yes" also leaves TreatAsFDE
                ' enabled.
                If .CompleteBeforeApril15YNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not _
                       GeneralHelpers.ExactMatch(.CompleteBeforeApril15YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(
                           YNAnswer.Fields.ISYES), True) Then
                    ' Otherwise the Extension answer decides. "yes" enables TreatAsFDE; any other
                    ' answer, or none, disables it. Example: Form 5471 "yes",
                    ' CompleteBeforeApril15 "no", Extension empty gives True.
                    If Not .ExtensionYNAnswerIDComboBox.SelectedValue Is Nothing Then

                        state_IsTreatAsFDEYNAnswerIDDisabled = Not GeneralHelpers.ExactMatch(
                            .ExtensionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(
                                YNAnswer.Fields.ISYES), True)
                    Else
                        state_IsTreatAsFDEYNAnswerIDDisabled = True
                    End If
                Else
                    state_IsTreatAsFDEYNAnswerIDDisabled = False
                End If
            Else
                state_IsTreatAsFDEYNAnswerIDDisabled = False
            End If

            ' Empty or not "yes" makes the Form 5471 question read-only in RefreshState.
            Dim state_Ownership100PercentYNAnswerID_IsNotYes As Boolean = .Ownership100PercentYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                    Not GeneralHelpers.ExactMatch(
                        .Ownership100PercentYNAnswerIDComboBox.SelectedDataRow _
                            .Field(Of Boolean)(YNAnswer.Fields.ISYES), True)

            ' Arguments are positional, so their order must match the State constructor's
            ' parameter order exactly.
            Return New State _
                (state_HasNoTaxCompanyID,
                 state_CompleteBeforeApril15YNAnswerID_IsNotNo,
                 state_ContinueToFileYNAnswerID_IsNotNo,
                 state_HasTaxCompanyID,
                 state_Form5471FiledTypeID_IsNotYes,
                 state_HasNoCountryID,
                 state_HasNoTaxCompanySocialSecurityAgreement,
                 state_IsCompanyQuestionnaireYNAnswerIDDisabled,
                 state_IsTreatAsFDEYNAnswerIDDisabled,
                 state_Ownership100PercentYNAnswerID_IsNotYes)
        End With
    End Function

    ''' <summary>
    ''' Recomputes the snapshot, then rebuilds each question's state permission from scratch and
    ''' applies it. It runs after Main_RefreshControlPermissions in the combo handlers, so the Save
    ''' and Delete modal permissions set there are in place when ApplyPermissionType runs here.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields

                ' Stored in the field so CurrentState exposes the same snapshot used for the
                ' permissions below.
                _currentState = GetState()

                ' Rules below only ever set ReadOnly, never back to editable, so resetting first
                ' is what lets a question become editable again once its condition clears. Several
                ' rules per control act as an OR: any one true makes it read-only.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ResetState()
                .CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.ResetState()
                .ContinueToFileYNAnswerIDComboBox.ControlPermissions.ResetState()
                .ExtensionYNAnswerIDComboBox.ControlPermissions.ResetState()
                .Form5471FiledTypeIDComboBox.ControlPermissions.ResetState()
                .Ownership100PercentYNAnswerIDComboBox.ControlPermissions.ResetState()
                .TreatAsFDEYNAnswerIDComboBox.ControlPermissions.ResetState()

                ' With no country there is no agreement to evaluate, so the questionnaire is
                ' locked regardless of the next rule.
                If _currentState.HasNoCountryID Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType =
                        PermissionType.ReadOnly
                End If

                If _currentState.IsCompanyQuestionnaireYNAnswerIDDisabled Then
                    .CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType =
                        PermissionType.ReadOnly
                End If

                ' CompleteBeforeApril15 is editable only when ContinueToFile is "no" and the
                ' country has the agreement.
                If _currentState.ContinueToFileYNAnswerID_IsNotNo Then
                    .CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.StatePermissionType =
                        PermissionType.ReadOnly
                End If
                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.StatePermissionType =
                        PermissionType.ReadOnly
                End If

                ' ContinueToFile is editable only when the Form 5471 answer is "yes" and the
                ' agreement exists.
                If _currentState.Form5471FiledTypeID_IsNotYes Then
                    .ContinueToFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .ContinueToFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Extension is editable only when CompleteBeforeApril15 is "no" and the agreement
                ' exists.
                If _currentState.CompleteBeforeApril15YNAnswerID_IsNotNo Then
                    .ExtensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .ExtensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Form 5471 is editable only with the agreement and an Ownership100Percent answer
                ' of "yes".
                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .Form5471FiledTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.Ownership100PercentYNAnswerID_IsNotYes Then
                    .Form5471FiledTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .Ownership100PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType =
                        PermissionType.ReadOnly
                End If
                ' TreatAsFDE needs the agreement and must also pass the branching test computed in
                ' GetState.
                If _currentState.HasNoTaxCompanySocialSecurityAgreement Then
                    .TreatAsFDEYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsTreatAsFDEYNAnswerIDDisabled Then
                    .TreatAsFDEYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Permissions are applied only after every rule has been evaluated, so a control
                ' never shows an intermediate state.
                .CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ContinueToFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ExtensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Form5471FiledTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .Ownership100PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .TreatAsFDEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()


                ' No rule above changes these two, but they were reset with the others and are
                ' applied last.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                  ex.UserErrorMessage, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                  "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Main Save/Cancel Buttons "

    ''' <summary>
    ''' Saves only when the Save button is enabled and the binder's pre-save step passes. After a
    ''' successful save it closes, reloads or resets the screen according to the configuration. The
    ''' custom post-save hook runs after any save attempt, even a failed one, and receives the
    ''' outcome.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim postSaveSuccessful As Boolean = True
        Dim customSaveSuccessful As Boolean = True

        With _cfg.Fields

            ' Also guards the direct call made by the Alt+S shortcut.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                ' A False pre-save result skips the save, the post-save hook and any refresh.
                If _cfg.DataBinder.Main_PreSave Then

                    postSaveSuccessful = _cfg.DataBinder.Main_Save()

                    ' customSaveSuccessful is never changed in this method, so the outcome rests
                    ' on Main_Save alone.
                    If postSaveSuccessful And customSaveSuccessful Then

                        ' Setting DialogResult on a dialog shown modally closes it with OK. The
                        ' post-save hook below still runs afterwards.
                        If _cfg.IsCloseOnSave Then

                            _cfg.DialogForm.DialogResult = DialogResult.OK

                        ElseIf Not _cfg.IsResetOnSave Then

                            ' Keeping the screen open: the saved record's ID is handed to the
                            ' spawn parameters, then the screen is reinitialised and refreshed so
                            ' it reloads that record.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxCompanyID = .TaxCompanyID
                            _cfg.Refresh()

                        End If
                    End If

                    Try

                        ' Receives the save outcome, so the hook can react to failures too. A
                        ' returned user message is shown in an OK box.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, postSaveSuccessful)

                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If

                    Catch ex As Exception

                        ' A hook exception is logged rather than raised, and the early Return
                        ' skips the reset-on-save refresh below.
                        MainForm.LogCustomMethodException(ex,
                                                          "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxCompany\TaxCompany.Editor\BusinessLogic.vb",
                                                          "MainSaveButton_Click")
                        Return

                    End Try

                    ' Reset-on-save reinitialises the screen without setting a TaxCompanyID here;
                    ' this runs only after the hook has finished.
                    If postSaveSuccessful And customSaveSuccessful AndAlso _cfg.IsResetOnSave Then

                        _cfg.IsInitialised = False
                        _cfg.Refresh()

                    End If
                End If
            End If

        End With

    End Sub


    ''' <summary>
    ''' Closes with Cancel immediately; unsaved edits are discarded without a prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub

    ''' <summary>
    ''' Deletes only after a Yes confirmation and closes with OK only if the binder reports success.
    ''' A No answer or a failed delete leaves the dialog open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim msgboxResult As DialogResult _
                = MessageBoxHelper.ShowYesNo(
                    "Are you sure you want to delete this record and all associated data?",
                    False)

            If msgboxResult = DialogResult.Yes Then

                ' Delete is enabled only when TaxCompanyID is set (see
                ' Main_RefreshControlPermissions), so this runs on an already stored record.
                If _cfg.DataBinder.Delete() Then

                    _cfg.DialogForm.DialogResult = DialogResult.OK

                End If

            End If

        End With

    End Sub

#End Region

End Class

End Namespace
