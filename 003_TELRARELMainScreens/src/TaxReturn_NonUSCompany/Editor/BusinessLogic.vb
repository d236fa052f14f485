' Runs the event logic of a tax-return editor screen whose combo boxes record yes/no and
' percentage answers about non-US companies, alongside a grid of tax companies with an add button
' and an edit button column. When an answer changes, its handler clears the answers that depend on
' it, marks the data binder dirty, recalculates the modal (dirty-driven) permissions and then
' rebuilds the state permissions from a fresh State snapshot. Every piece of screen data is
' reached through the shared Configuration, which holds the fields, binder, dialog form and spawn
' parameters. Most handlers send failures to SetAbortAndClose, and their Finally block escalates
' to a critical screen error. Saving runs a permission check, then the binder's pre-save, then the
' custom pre-save, and then the save itself, after which the dialog either closes or reloads.
#Region "Imports"
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
#End Region

Namespace TaxReturn_NonUSCompany.Editor

''' <summary>
''' Each control carries several permission layers (state, modal, dependency). RefreshState fills
''' the state layer from a State snapshot, and Main_RefreshControlPermissions fills the modal layer
''' from the binder's dirty flag.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration that gives access to the fields, binder, dialog form, spawn
    ''' parameters and the abort flag. It is set once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The snapshot built by the most recent RefreshState call. It is Nothing until RefreshState
    ''' has run once.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Exposes the last snapshot to other code in the assembly. It is not recalculated here, so it
    ''' can be older than the current field values.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Stores the configuration only. No state or permissions are calculated until RefreshState or
    ''' the refresh methods are called.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "FormEvents"
    ''' <summary>
    ''' Opens the tax company editor as a dialog for the current tax return, then reloads this
    ''' screen when the dialog reports a change.
    ''' </summary>
    Public Sub MAIN_ADDTAXCOMPANYBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim screenFields As Fields = _cfg.Fields

        Dim result As Layout.Screens.ScreenResult = Base.App.MainForm.OpenDialog(GetType(Screens.TaxCompany.Editor.Configuration), New Screens.TaxCompany.Editor.SpawnParameters() With {.TaxReturnID = Me._cfg.Fields.TaxReturnID})
        ' The reload is skipped while the binder reports unsaved changes, so a refresh cannot run
        ' over edits the user has not saved.
        If Not Me._cfg.DataBinder.IsDirty Then
            ' The screen reloads when the dialog ended with anything other than Cancel, or when it
            ' reports a row-version validation, even if it was cancelled.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                Me._cfg.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen. F7 and F8 move focus backward and forward between
    ''' controls, F12 and F11 highlight the Save and Cancel buttons, and Alt+S and Alt+C run the
    ''' Save and Cancel handlers.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With Me._cfg
                ' SelectNextControl is given False for F7 and True for F8, which sets the
                ' direction of the move from the active control.
                If e.KeyCode = Keys.F7 Then
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    Me._cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The shortcut only runs Save when the button's current permission is Edit. A
                    ' hidden or disabled Save button therefore cannot be triggered from the
                    ' keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    Me._cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message along, so the abort
            ' report can show details specific to the screen.
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            ' This runs on every exit path. It checks the configuration's flag rather than this
            ' call's own outcome, so a flag set elsewhere also escalates here.
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub

    ' Tab Click

    Public Sub RefreshGrids_MainTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ' The grid is set up lazily the first time the main tab is refreshed, so the later calls
        ' here always work on an initialised grid.
        If Not Me._cfg.Fields.Grid.IsInitialised Then Me._cfg.Fields.Grid.Initialise()
        ' The grid's state permission is recalculated before any data reload, so the grid's
        ' visibility follows the current tax company flag.
        Me._cfg.BusinessLogic.RefreshState_Grid()
        ' Grid data is reloaded when the screen is not yet initialised, when the grid holds edits,
        ' or when the cached grid data is no longer valid. Otherwise the existing rows are kept.
        If Not Me._cfg.IsInitialised OrElse Me._cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            Me._cfg.DataBinder.Refresh_Grid()
            ' After a reload the dependency layer is set to Edit, which makes the grid editable as
            ' far as that layer is concerned.
            Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
        End If

    End Sub

#End Region

    ' Grid
#Region "General"
    ''' <summary>
    ''' Recalculates only the grid's state permission from a fresh State. It does not store that
    ''' State in _currentState.
    ''' </summary>
    Public Sub RefreshState_Grid()
        Try
            Dim screenFields As Fields = Me._cfg.Fields
            Dim gridState As State = GetState()
            ' The grid's state layer is reset first, so a Hidden value from an earlier call does
            ' not linger once a tax company exists.
            screenFields.Grid.ControlPermissions.ResetState()

            ' When the tax return has no tax company, the whole grid is hidden through its state
            ' layer.
            If gridState.HasNoTaxCompany Then screenFields.Grid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            ' do not make any calls to ApplyPermissionType as that will be done in the Screen.vb file

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Grid_ButtonClick"
    ''' <summary>
    ''' Handles the grid's button column by matching the button's name. Any other name falls through
    ''' the Select and does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Controls.Grids.GridRow)
        'Get the screen config
        Dim screenFields As Fields = Me._cfg.Fields
        Select Case buttonName
            Case "GRID_EDITTAXCOMPANYBUTTON"

                ' A row without a tax company ID opens no dialog.
                If row.Value(Fields.Grid_Columns.TaxCompanyID) IsNot Nothing Then

                    ' The tax company editor is opened with the row's ID, cast to a nullable
                    ' integer, so it loads that existing company rather than starting a new one.
                    Dim result As Layout.Screens.ScreenResult = Base.App.MainForm.OpenDialog(GetType(Screens.TaxCompany.Editor.Configuration), New Screens.TaxCompany.Editor.SpawnParameters() With {.TaxCompanyID = CType(row.Value(Fields.Grid_Columns.TaxCompanyID), Integer?)})
                    ' The rule is the same as for the add button. Any result other than Cancel, or
                    ' a row-version validation, reloads the screen, and here there is no dirty
                    ' check first.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        Me._cfg.Refresh()
                    End If

                End If

        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Lets a double-click on a row act like pressing the edit button in that row.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As Controls.Grids.GridRow)
        'Get the screen config
        Dim screenFields As Fields = Me._cfg.Fields

        'If this is the edit button then do nothing if permissions are hidden 
        If Fields.Grid_Columns.EditTaxCompanyButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
           Fields.Grid_Columns.EditTaxCompanyButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled AndAlso
          Not Fields.Grid_Columns.EditTaxCompanyButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxCompanyButton.ControlPermissions.IsModal Then
            ' The condition is read as Edit OrElse (Disabled AndAlso not a data action AndAlso not
            ' modal), because AndAlso binds more tightly than OrElse. For example, a Disabled
            ' button that is not a data action and not modal still opens the editor, while Hidden
            ' never does.
            Grid_ButtonClick(sender, "GRID_EDITTAXCOMPANYBUTTON", row)
        End If
    End Sub

#Region "Main"
    ''' <summary>
    ''' Each handler below follows one pattern. It clears the answers that depend on the changed
    ''' combo, marks the binder dirty, refreshes the modal permissions and then rebuilds the state.
    ''' Here the paired HasValue and Not HasValue tests together clear both the acquired-this-year
    ''' and the family answers on any change.
    ''' </summary>
    Public Sub NonUSCompany10PercentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing
            ' Because exactly one of each pair of tests is true, the family combo is emptied
            ' whether the 10 percent answer was set or cleared.
            If (Not screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = Nothing

            ' The binder is marked dirty by hand, since a cleared dependent value still counts as
            ' a change to save. Main_RefreshControlPermissions reads this flag at once.
            Me._cfg.DataBinder.IsDirty = True
            ' With None, only the add button, the grid edit column and the Save and Cancel buttons
            ' change. The modal permissions of the input controls are left as they are.
            Main_RefreshControlPermissions(UserInteractionType.None)
            ' The state is rebuilt after the dependent combos are cleared, so the State flags see
            ' their empty values. For example, an empty 10 percent answer disables the
            ' acquired-this-year combo.
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Here any change to the 50 percent answer clears both the 10 percent answer and the family
    ''' answer, because each is cleared in both the HasValue and the Not HasValue case.
    ''' </summary>
    Public Sub NonUSCompany50PercentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue = Nothing
            ' Clearing the 10 percent combo through SelectedValue may raise that combo's own
            ' change handler, which would clear its dependents in turn.
            If (Not screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = Nothing

            ' The same dirty, permission and state sequence as the 10 percent handler. The order
            ' matters because RefreshState reads the combos that were just cleared.
            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Any change to the acquired-this-year answer clears the questionnaire answer, whether a value
    ''' was chosen or removed.
    ''' </summary>
    Public Sub NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            ' The state refresh that follows recalculates the questionnaire combo's permission
            ' from the flags in the new snapshot.
            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Any change to the family acquired-this-year answer clears the questionnaire answer, by the
    ''' same pairing of HasValue tests.
    ''' </summary>
    Public Sub NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Any change to the family percentage clears both the family acquired-this-year answer and the
    ''' questionnaire answer.
    ''' </summary>
    Public Sub NonUSCompanyFamilyPercentIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing
            ' The questionnaire combo is cleared here as well, because the percentage also feeds
            ' the family details flag in GetState.
            If (Not screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Any change to the family yes/no answer clears the family percentage, which in turn disables
    ''' or enables the percentage combo through NonUSCompanyFamilyYNAnswerID_IsNotYes.
    ''' </summary>
    Public Sub NonUSCompanyFamilyYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue = Nothing

            'clear controls
            If (screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue = Nothing

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' A change to the notes text affects no other answer, so only the dirty flag and the modal
    ''' permissions are updated. No State is rebuilt.
    ''' </summary>
    Public Sub NonUSCompanyNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            ' Typing marks the screen dirty, which makes Save visible and changes the Cancel
            ' caption in Main_RefreshControlPermissions.
            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' The questionnaire answer has no dependents here, so only the dirty flag and the modal
    ''' permissions change.
    ''' </summary>
    Public Sub NonUSCompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "Main"
    ''' <summary>
    ''' Any change to the main non-US company answer clears the notes, and the state refresh then
    ''' enables the notes only when that answer is Yes.
    ''' </summary>
    Public Sub NonUSCompanyYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'clear the control
            If (Not screenFields.NonUSCompanyYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyNotesTextBox.Value = Nothing

            'clear controls
            If (screenFields.NonUSCompanyYNAnswerIDComboBox.SelectedValue.HasValue) Then screenFields.NonUSCompanyNotesTextBox.Value = Nothing

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.None)
            RefreshState()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

#Region "General"
    ''' <summary>
    ''' Sets the modal layer from the binder's dirty flag and the kind of interaction. Controls are
    ''' locked while changes are pending, Save is shown only when dirty, and the grid is re-applied
    ''' at the end.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim screenFields As Fields = Me._cfg.Fields

        'Form Input permissions
        Dim IsDirty = Me._cfg.DataBinder.IsDirty
        ' The value is True and is not changed in this method, so savability depends here only on
        ' the dirty flag.
        Dim isSavable As Boolean = True

        ' A Static local in an instance method keeps one value per BusinessLogic instance across
        ' calls. It starts at False, so a first call while the screen is clean skips the block
        ' below.
        Static WasDirty As Boolean
        ' The modal permissions of the inputs, the add button and the grid edit column are only
        ' rewritten when the dirty flag flips. Repeated calls with the same flag leave those
        ' settings untouched.
        If WasDirty <> IsDirty Then

            WasDirty = IsDirty

            Dim isDirtyInputPermission As Security.PermissionType
            Dim isDirtyFKLookupPermission As Security.PermissionType

            ' While dirty, inputs become Disabled and the add button becomes Hidden. When clean,
            ' both go back to Edit.
            If IsDirty Then
                isDirtyInputPermission = Security.PermissionType.Disabled
                isDirtyFKLookupPermission = Security.PermissionType.Hidden
            Else
                isDirtyInputPermission = Security.PermissionType.Edit
                isDirtyFKLookupPermission = Security.PermissionType.Edit
            End If

            ' None leaves the inputs' modal permissions alone. This is the value every handler in
            ' this file passes.
            If userInteractionType = UserInteractionType.None Then

            ElseIf userInteractionType = UserInteractionType.ChangedValueOfAComponent Then

                ' This branch and the next one set the same nine input controls to the same value,
                ' so the only difference between them is which interaction type triggers it.
                screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyNotesTextBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission

            ElseIf userInteractionType = UserInteractionType.NewOrEditedInputFromAGrid Then

                screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyNotesTextBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission
                screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyInputPermission

            End If

            ' Hiding the add button while dirty stops the user from opening the tax company dialog
            ' over unsaved edits.
            screenFields.Main_AddTaxCompanyButton.ControlPermissions.ModalPermissionType = isDirtyFKLookupPermission

            ' The edit column is reached through the shared Grid_Columns member rather than this
            ' screen's field instance. Disabled here still lets a row double-click open the
            ' editor, as Grid_RowDoubleClick allows.
            Fields.Grid_Columns.EditTaxCompanyButton.ControlPermissions.ModalPermissionType = isDirtyInputPermission

        End If

        'Form Savability
        If Not IsDirty OrElse Not isSavable Then
            ' Save is hidden when nothing has changed. Both the keyboard shortcut and
            ' MainSaveButton_Click check for Edit, so a clean screen cannot save.
            screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        Else
            screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        End If

        ' A clean screen shows the Cancel button's default caption. A dirty one shows "&Cancel",
        ' where the ampersand marks C as the access key.
        If Not IsDirty Then
            screenFields.MainCancelButton.ResetCaption()
        Else
            screenFields.MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel keeps Edit in the modal layer whatever the dirty state, so the dialog can always
        ' be left.
        screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit

        ' The grid's permissions are applied here. RefreshState_Grid only sets them and leaves
        ' applying to other code.
        screenFields.Grid.ApplyPermissionType()

    End Sub
#End Region

#Region "RefreshState"
    ''' <summary>
    ''' Reads the current field and combo values and turns them into yes/no flags in a new State.
    ''' Nothing on screen is changed.
    ''' </summary>
    Protected Function GetState() As State
        Dim screenFields As Fields = Me._cfg.Fields

        ' A tax return counts as new when it has no ID yet. The two flags are exact opposites.
        Dim isNew As Boolean = (Not screenFields.TaxReturnID.HasValue)
        Dim isNotNew As Boolean = (screenFields.TaxReturnID.HasValue)
        ' The flag is set only when HasTaxCompany exactly matches False, so it depends on how
        ' ExactMatch treats a missing value.
        Dim IsNTC As Boolean = (GeneralHelpers.ExactMatch(screenFields.HasTaxCompany, False))
        Dim isNotValidNationality As Boolean = (GeneralHelpers.ExactMatch(screenFields.IsNotValidNationality, True))
        ' The flag is True unless at least one of the three trigger answers is set. For example,
        ' acquired this year set to a Yes row makes the flag False, and three empty combos make it
        ' True.
        Dim isNotCompanyFamilyDetailsReq As Boolean = Not (
            (screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)) OrElse
            (screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedDataRow.Field(Of Boolean)(CompanyFamilyPercent.Fields.ISMORETHAN50), True)) OrElse
            (screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)))

        ' An empty combo counts as "not No". For example, with nothing selected both the IsNotNo
        ' and the IsNotYes flags for the 10 percent answer are True, which disables its dependents
        ' in RefreshState.
        Dim NonUSCompany10PercentYNAnswerID_IsNotNo As Boolean = (Not screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True))
        Dim NonUSCompany10PercentYNAnswerID_IsNotYes As Boolean = (Not screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))
        Dim NonUSCompany50PercentYNAnswerID_IsNotNo As Boolean = (Not screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True))
        Dim NonUSCompany50PercentYNAnswerID_IsNotYes As Boolean = (Not screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))
        ' Unlike the others, this flag is True for an empty percentage as well as for a row marked
        ' more than 50. Only a row whose flag is not True leaves it False.
        Dim NonUSCompanyFamilyPercentID_IsMoreThan50 As Boolean = (Not screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(screenFields.NonUSCompanyFamilyPercentIDComboBox.SelectedDataRow.Field(Of Boolean)(CompanyFamilyPercent.Fields.ISMORETHAN50), True))
        Dim NonUSCompanyFamilyYNAnswerID_IsNotYes As Boolean = (Not screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))
        Dim NonUSCompanyYNAnswerID_IsNotYes As Boolean = (Not screenFields.NonUSCompanyYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(screenFields.NonUSCompanyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))

        ' The final status flag, and the version checks below, use values loaded into the fields,
        ' not anything the user selects.
        Dim TaxReturnStatusID_IsFinal As Boolean = (GeneralHelpers.ExactMatch(screenFields.TaxReturnStatusID_IsFinal, True))
        ' For example, VersionNo 2 sets VersionNoMoreThan1, VersionNo 1 sets VersionNoEquals1, and
        ' a missing version leaves both to ExactMatch and GreaterThan.
        Dim VersionNoMoreThan1 As Boolean = (GeneralHelpers.GreaterThan(screenFields.VersionNo, 1))
        Dim VersionNoEquals1 As Boolean = (GeneralHelpers.ExactMatch(screenFields.VersionNo, 1))

        ' The arguments are passed by position, so their order must match the State constructor's
        ' parameter list.
        Return New State(isNew, isNotNew, IsNTC, isNotValidNationality,
                         isNotCompanyFamilyDetailsReq,
                         NonUSCompany10PercentYNAnswerID_IsNotNo,
                         NonUSCompany10PercentYNAnswerID_IsNotYes,
                         NonUSCompany50PercentYNAnswerID_IsNotNo,
                         NonUSCompany50PercentYNAnswerID_IsNotYes,
                         NonUSCompanyFamilyPercentID_IsMoreThan50,
                         NonUSCompanyFamilyYNAnswerID_IsNotYes,
                         NonUSCompanyYNAnswerID_IsNotYes,
                         TaxReturnStatusID_IsFinal, VersionNoMoreThan1, VersionNoEquals1)
    End Function
    ''' <summary>
    ''' Rebuilds the state layer of every main control. It stores a new snapshot, resets each
    ''' control, disables or hides them by their rules, and then applies the result.
    ''' </summary>
    Public Sub RefreshState()
        Try
            Dim screenFields As Fields = Me._cfg.Fields

            'change the state
            Me._currentState = GetState()

            'go to the default state
            screenFields.MainSaveButton.ControlPermissions.ResetState()
            ' The reset comes first so that each rule below can only add restrictions. Without it,
            ' a control disabled by an earlier state would stay disabled after its condition
            ' cleared.
            screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyNotesTextBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.ResetState()
            screenFields.Main_AddTaxCompanyButton.ControlPermissions.ResetState()

            'call custom state code
            If _currentState.IsNotValidNationality Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' Each rule sets the same value, so the conditions for one control act as an OR and
            ' their order does not matter. For example, a 50 percent answer of No, with the other
            ' flags False, leaves the 10 percent combo enabled.
            If _currentState.NonUSCompany50PercentYNAnswerID_IsNotNo Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' VersionNoEquals1 disables the ownership answers, while the notes and the main answer
            ' below are disabled on VersionNo_GreaterThan1 instead.
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The acquired-this-year answer can be edited only when the 10 percent answer is Yes.
            ' An empty answer also counts as not Yes.
            If _currentState.NonUSCompany10PercentYNAnswerID_IsNotYes Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The family acquired-this-year combo stays disabled while the family percentage is
            ' empty or more than 50, and opens only for a percentage row not marked more than 50.
            If _currentState.NonUSCompanyFamilyPercentID_IsMoreThan50 Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The family percentage opens only after the family yes/no answer is Yes, and that
            ' answer is cleared when the family answer changes.
            If _currentState.NonUSCompanyFamilyYNAnswerID_IsNotYes Then screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The family yes/no combo opens only when both the 10 percent and the 50 percent
            ' answers are No, since an empty answer also counts as not No.
            If _currentState.NonUSCompany10PercentYNAnswerID_IsNotNo Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.NonUSCompany50PercentYNAnswerID_IsNotNo Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNoEquals1 Then screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The notes are editable only when the main non-US company answer is Yes.
            If _currentState.NonUSCompanyYNAnswerID_IsNotYes Then screenFields.NonUSCompanyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNo_GreaterThan1 Then screenFields.NonUSCompanyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            ' The questionnaire combo is disabled by the snapshot's IsQuestionnaireReq flag. That
            ' flag's rule comes from State, not from GetState.
            If _currentState.IsQuestionnaireReq Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If _currentState.IsNotValidNationality Then screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.VersionNo_GreaterThan1 Then screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            ' Save's state layer is disabled for an invalid nationality or a final return. Its
            ' modal layer is set separately in Main_RefreshControlPermissions.
            If _currentState.IsNotValidNationality Then screenFields.MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            ' The add button is hidden rather than disabled, so it disappears from the screen
            ' under these conditions.
            If _currentState.IsNotValidNationality Then screenFields.Main_AddTaxCompanyButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
            ' The add button appears only when the 50 percent answer is Yes. Empty or No hides it.
            If _currentState.NonUSCompany50PercentYNAnswerID_IsNotYes Then screenFields.Main_AddTaxCompanyButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
            If _currentState.TaxReturnStatusID_IsFinal Then screenFields.Main_AddTaxCompanyButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
            If _currentState.VersionNoEquals1 Then screenFields.Main_AddTaxCompanyButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            'apply the state
            screenFields.NonUSCompany10PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            ' Applying after all the rules means each control is redrawn once with its combined
            ' permission.
            screenFields.NonUSCompany50PercentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyFamilyPercentIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyFamilyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyNotesTextBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.NonUSCompanyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            screenFields.Main_AddTaxCompanyButton.ControlPermissions.ApplyPermissionType()
            ' Save is applied last among these controls, after its state layer has been settled
            ' above.
            screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If (Me._cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me._cfg)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Saves the main tab. It returns early when Save is not editable, when the binder's pre-save
    ''' fails, or when the custom pre-save fails or throws, so the save never runs in those cases.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClosedAutomatically = True

        Dim screenFields As Fields = Me._cfg.Fields

        ' This repeats the Edit check, because the keyboard shortcut and other callers can reach
        ' this method directly.
        If Not screenFields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then Return
        ' The binder's pre-save runs before the custom step. A False result stops the save without
        ' any message from this method.
        If Not Me._cfg.DataBinder.Main_PreSave() Then Return
        Try

            ' The result is kept on the configuration, so other code can read the outcome of the
            ' pre-save.
            Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.Main_PreSave(sender, e)
            ' A failed custom pre-save shows its user message only when it has one, and otherwise
            ' stops silently.
            If Not Me._cfg.CustomMethodResult.Success Then
                If Me._cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
                Return
            End If

        Catch ex As Exception
            ' An exception thrown by the custom pre-save is logged and shown to the user, and the
            ' save does not go ahead.
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
            Return

        End Try

        'Save in the Main tab
        Dim wasSaveSuccessful = Me._cfg.DataBinder.Main_Save()

        ' ClosedAutomatically is True throughout this method, so this branch depends on whether
        ' the save succeeded.
        If wasSaveSuccessful And ClosedAutomatically Then
            If Me._cfg.IsCloseOnSave Then
                ' Setting DialogResult on a modal WinForms dialog closes it and passes OK to the
                ' caller, which makes the opener reload.
                Me._cfg.DialogForm.DialogResult = DialogResult.OK
            Else
                'the form will keep its spawn parameters that were set in the binder so that it can be refreshed if needed

                If Not Me._cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes Refresh start over. The grid tab's reload test,
                    ' for example, also reloads when the screen is not initialised.
                    Me._cfg.IsInitialised = False
                    ' The current TaxReturnID is copied into the spawn parameters, so a return
                    ' that has just been saved for the first time reloads under its new ID.
                    Me._cfg.SpawnParameters.TaxReturnID = screenFields.TaxReturnID
                    Me._cfg.Refresh()
                End If

            End If
        End If

        ' This check is separate from the one above, so it also runs when IsCloseOnSave is set.
        ' Here Refresh uses the spawn parameters without copying the current ID.
        If wasSaveSuccessful And ClosedAutomatically AndAlso Me._cfg.IsResetOnSave Then
            'the form will keep its spawn parameters that were set in the binder so that it can be refreshed if needed
            Me._cfg.IsInitialised = False
            Me._cfg.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Closes the dialog without saving. The caller sees Cancel, and the add and edit flows reload
    ''' only on a non-Cancel result or a row-version validation.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim screenFields As Fields = Me._cfg.Fields

        ' The result is set before Close so that the caller reads Cancel whatever way the form
        ' ends up closing.
        Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
        Me._cfg.DialogForm.Close()

    End Sub

End Class

End Namespace
