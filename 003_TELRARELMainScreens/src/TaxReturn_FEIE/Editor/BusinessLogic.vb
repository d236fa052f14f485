' Drives the permission and state logic of a dialog that edits foreign earned income exclusion
' answers and years for a tax return and, when one is included, the spouse. Control events from
' the shared configuration's field set land in the handlers here. Each handler marks the data
' binder dirty, refreshes the Save and Cancel buttons through Main_RefreshControlPermissions, and
' may then call RefreshState. RefreshState rebuilds a State snapshot and turns its flags into deny
' rules on each control. Every event handler sends exceptions to the configuration's
' abort-and-close path and shows a critical screen error once that flag is set.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_FEIE.Editor
''' <summary>
''' Holds no data of its own beyond the configuration and the last State snapshot; the controls,
''' data binder, dialog form and spawn parameters are all reached through _cfg.
''' </summary>
Public Class BusinessLogic

#Region "Private Class Level Variables"

    ''' <summary>
    ''' Set once in the constructor; every member goes through it to reach the controls in Fields,
    ''' the DataBinder and the dialog form.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, so it holds the default State value until RefreshState first
    ''' runs.
    ''' </summary>
    Private _currentState As State

#End Region

#Region "Properties"

    ''' <summary>
    ''' Lets other screen code read the flags that were last used to apply the state permissions.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Public Methods" 

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to navigation and to the Save and Cancel buttons; keys
    ''' not listed here fall through and do nothing.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    '-- Pressing F7 is the same as pressing SHIFT-TAB. In this case F7 exists because when dropping
                    '-- down a Combo we do not have the ability to determine which shift key is being pressed along with the TAB key.
                    .SelectNextControl(.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    '-- Pressing F8 is the same as pressing TAB. In this case F8 exists because when dropping
                    '-- down a Combo we do not have the ability to check whether the shift key(s) are pressed in addition to the TAB key.
                    .SelectNextControl(.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only highlight the buttons; unlike Alt+S and Alt+C, they neither
                    ' select nor click them.
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                     ' The shortcut is dropped unless Save is currently allowed, so Alt+S cannot
                     ' save while the state rules or a clean data binder have denied the button.
                     If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainSaveButton.Select()
                        ' MainSaveButton_Click has no handler of its own, so any save exception is
                        ' caught by the Catch blocks of this method.
                        .BusinessLogic.MainSaveButton_Click(Nothing,Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch s As Structures.ScreenDataException
            ' ScreenDataException carries its own message, parameter text and user message, which
            ' are passed on; a general exception below is passed with those slots set to Nothing.
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "KeyDown")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "KeyDown")
        Finally
            ' This runs in Finally, so the critical error screen also appears when an earlier call
            ' has already set the abort flag, even if this method threw nothing.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "TaxReturnID"

    ''' <summary>
    ''' Reloads both year lists whenever the tax return ID changes, because the years offered depend
    ''' on that return; with no ID both year combos are locked through their dependency permission.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The year is cleared before the list is rebuilt, so a year picked for an earlier
                ' return does not survive the change.
                .FEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                If Not .TaxReturnID Is Nothing Then
                    .FEIEYearComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
                    ' The result is stored in SCREENDATA so the loaded list lives beyond this
                    ' call; the same lookup arguments are used for the spouse list below, but each
                    ' combo keeps its own cache item.
                    SCREENDATA.FEIEYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, True, False, False, .TaxReturnID, False, False, Nothing)
                    If SCREENDATA.FEIEYearComboBox_CACHEITEM.Success = False Then
                        ' A failed lookup is turned into a ScreenDataException so that the Catch
                        ' below closes the screen with the lookup's own error details.
                        Throw New Structures.ScreenDataException(SCREENDATA.FEIEYearComboBox_CACHEITEM, False, False)
                    Else
                        ' Events are suppressed while the list is loaded, so filling the combo
                        ' does not run the year change handlers, which would mark the form dirty.
                        WFSV.IsSuppressEvents = True
                        .FEIEYearComboBox.Initialize(SCREENDATA.FEIEYearComboBox_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)
                        WFSV.IsSuppressEvents = False
                    End If
                Else
                    .FEIEYearComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Deny
                End If
                ' The spouse year follows the same steps as the primary year above, with its own
                ' cache item and dependency permission.
                .SpouseFEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                If Not .TaxReturnID Is Nothing Then
                    .SpouseFEIEYearComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
                    SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, True, False, False, .TaxReturnID, False, False, Nothing)
                    If SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM.Success = False Then
                        Throw New Structures.ScreenDataException(SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM, False, False)
                    Else
                        WFSV.IsSuppressEvents = True
                        .SpouseFEIEYearComboBox.Initialize(SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)
                        WFSV.IsSuppressEvents = False
                    End If
                Else
                    .SpouseFEIEYearComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Deny
                End If
            End With
        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "FEIEYNAnswerIDComboBox"

    ''' <summary>
    ''' A change to the primary yes/no answer invalidates the chosen year, and it can also change
    ''' which controls are denied, so both the button permissions and the full state are refreshed.
    ''' </summary>
    Public Sub FEIEYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' Both branches clear the year, so whatever the new answer is, including no
                ' answer, the year must be picked again.
                If .FEIEYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .FEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                End If
                If .FEIEYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .FEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                End If
            End With
            _cfg.DataBinder.IsDirty = True
            ' Main_RefreshControlPermissions runs first so that Save reflects the dirty flag set
            ' just above, before RefreshState applies the state rules.
            Main_RefreshControlPermissions(UserInteractionType.Enter)
            RefreshState()
        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "FEIEYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "FEIEYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "SpouseFEIEYNAnswerIDComboBox"

    ''' <summary>
    ''' Mirrors the primary answer handler for the spouse: any new spouse answer clears the spouse
    ''' year, then permissions and state are refreshed.
    ''' </summary>
    Public Sub SpouseFEIEYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If .SpouseFEIEYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .SpouseFEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                End If
                If .SpouseFEIEYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                    .SpouseFEIEYearComboBox.SelectedValue = New Nullable(Of Integer)()
                End If
            End With
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Enter)
            RefreshState()
        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "SpouseFEIEYNAnswerIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "SpouseFEIEYNAnswerIDComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "FEIEYearComboBox"

    ''' <summary>
    ''' The year is not part of the State snapshot, so this handler only marks the data dirty and
    ''' refreshes the Save and Cancel buttons, without calling RefreshState.
    ''' </summary>
    Public Sub FEIEYearComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Enter)
        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "FEIEYearComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "FEIEYearComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "SpouseFEIEYearComboBox"

    ''' <summary>
    ''' The spouse year, like the primary year, does not feed GetState, so only the dirty flag and
    ''' button permissions are updated.
    ''' </summary>
    Public Sub SpouseFEIEYearComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Enter)
        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "SpouseFEIEYearComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "SpouseFEIEYearComboBox_SelectedValueChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Main"

    ''' <summary>
    ''' Sets the modal-level permission of Save and Cancel from the data binder's dirty flag.
    ''' IsValidCalc is never set to False, so Save is allowed exactly when the data is dirty; the
    ''' state-level denial from RefreshState still applies on top of this.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                    Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim IsDirtyCalc As Boolean = _cfg.DataBinder.IsDirty
            ' As a Static local it keeps its value between calls; it is brought in line with the
            ' current dirty flag on each call.
            Static IsDirtyCalc_Prev As Boolean
            Dim IsValidCalc As Boolean = True
            If IsDirtyCalc_Prev <> IsDirtyCalc Then
                IsDirtyCalc_Prev = IsDirtyCalc
            End If

            '-- Save, but dependent on base EDT control permissions...
            If IsDirtyCalc AndAlso IsValidCalc <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotApplicable
            End If

            '-- Cancel...
            If IsDirtyCalc = False Then
                ' A clean form shows the button's default caption; a dirty one shows "&Cancel",
                ' whose ampersand makes C the mnemonic and matches the Alt+C shortcut in KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is allowed at modal level whether or not the data is dirty, so the dialog can
            ' always be dismissed.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

        End With
    End Sub

    ''' <summary>
    ''' Builds a State by position from the current field values, so the argument order must match
    ''' the State constructor. Each flag is a Boolean. For example, a primary answer row whose ISYES
    ''' is False gives True for the primary not-yes flag, and so does no selection at all.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim RtnData = New State(
                .TaxReturnID Is Nothing,
                Not .TaxReturnID Is Nothing,
                .FEIEYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.FEIEYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                GeneralHelpers.ExactMatch( .InclSpouse_IsNo,True),
                GeneralHelpers.ExactMatch( .IsNotValidNationality,True),
                GeneralHelpers.ExactMatch( .IsProformaFEIE,True),
                GeneralHelpers.ExactMatch( .IsProformaSpouseFEIE,True),
                .SpouseFEIEYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.SpouseFEIEYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                GeneralHelpers.ExactMatch( .TaxReturnStatusID_IsFinal,True),
                GeneralHelpers.ExactMatch( .VersionNo,1) )
            Return RtnData
        End With
    End Function

    ''' <summary>
    ''' Clears the state-level permission on the four combos and Save, then sets Deny for each rule
    ''' whose flag is True, and finally applies the result. No rule sets Allow, so several
    ''' conditions on one control simply OR together.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' The reset must come before the rules; otherwise a Deny from an earlier call
                ' would stay in force after its condition had cleared.
                .MainSaveButton.ControlPermissions.ResetState()
                .FEIEYNAnswerIDComboBox.ControlPermissions.ResetState()
                .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.ResetState()
                .FEIEYearComboBox.ControlPermissions.ResetState()
                .SpouseFEIEYearComboBox.ControlPermissions.ResetState()
 
                If _currentState.FEIEYNAnswerIDComboBox_IsNotYes Then
                        .FEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsNotValidNationality Then
                        .FEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsProformaFEIE Then
                        .FEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                ' A final return status denies all four combos and Save. A snapshot where only
                ' that flag is True still leaves Cancel usable, because Cancel is neither reset
                ' nor applied here.
                If _currentState.TaxReturnStatusID_IsFinal Then
                        .FEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsNotValidNationality Then
                        .FEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsProformaFEIE Then
                        .FEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                        .FEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.InclSpouse_IsNo Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsNotValidNationality Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsProformaSpouseFEIE Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.SpouseFEIEYNAnswerID_IsNotYes Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                ' A version number of 1 locks only the spouse controls; the primary answer and
                ' year are not affected by it.
                If _currentState.VersionNoEquals1 Then
                        .SpouseFEIEYearComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.InclSpouse_IsNo Then
                        .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsNotValidNationality Then
                        .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsProformaSpouseFEIE Then
                        .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                        .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.VersionNoEquals1 Then
                        .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType =PermissionType.Deny
                End If

                '-- FIELD LEVEL PERMISSIONS
                .FEIEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .FEIEYearComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseFEIEYearComboBox.ControlPermissions.ApplyPermissionType()

                '-- SCREEN LEVEL PERMISSIONS
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch s As Structures.ScreenDataException
            _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_FEIE\TaxReturn_FEIE.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is allowed and the data binder's pre-save check passes. After a
    ''' successful save the dialog either closes with OK, reloads the same tax return, or resets the
    ''' screen, depending on the configuration flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Always True, so a successful save always goes on to the close, reload or reset steps
        ' below.
        Dim SaveAndExit As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                '-- Call generic Save framework...
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim IsSavedSuccessfully As Boolean = _cfg.DataBinder.Main_Save()
                    If IsSavedSuccessfully And SaveAndExit Then
                        ' Close-on-save takes priority over reloading; setting DialogResult is
                        ' enough to close a modal dialog, so no Close call is needed.
                        If _cfg.IsCloseOnSave Then
                            '-- Setting the DialogResult closes the dialog, which fires the Closing event of the form...
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            '-- When IsAddMode is True, the SpawnParameters will be set to Nothing, probably an
                            '-- ID parameter will have been set. When resubmitting, set the ItemIDs in the SpawnParameters
                            '-- again so that the same record is shown.
                            _cfg.IsInitialised = False

                            ' The current tax return ID is written back into the spawn parameters
                            ' before Refresh, so re-initialising loads the record that was just
                            ' saved.
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                    ' Reset-on-save runs Refresh without restoring the spawn parameters, so the
                    ' screen is rebuilt from whatever parameters it already holds.
                    If (IsSavedSuccessfully And SaveAndExit) AndAlso _cfg.IsResetOnSave Then
                        '-- Reset the Screen.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closes with a Cancel result without checking the dirty flag, so any unsaved changes are
    ''' dropped.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

#Region "FOLDER TABS"

#End Region

End Class
End Namespace
