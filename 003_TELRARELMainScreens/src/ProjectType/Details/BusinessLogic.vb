' Runs the project type details screen: it reacts to keys, to edits in the main fields and in two
' grids (efficiencies and extension types), checks that the data is valid, locks the rest of the
' application while changes are unsaved, and carries out save, cancel and delete. Every field
' handler marks the DataBinder dirty and calls Main_RefreshControlPermissions, and the grid
' handlers first store each row's validity in its ISVALID column and then make the same call,
' naming the grid. Main_RefreshControlPermissions combines the dirty flags with Main_IsValid and
' the two grid checks. It changes modal locks only when the combined dirty value differs from the
' one it last applied, but it sets Save and Cancel on every call. RefreshState separately applies
' add or edit permissions, depending on whether ProjectTypeID has a value. All controls, the
' DataBinder and the form are reached through the one Configuration passed to the constructor.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common

Namespace ProjectType.Details

    ''' <summary>
    ''' Apart from the Configuration, this class keeps only two pieces of state: the add/edit State
    ''' built by RefreshState and the last dirty value applied by Main_RefreshControlPermissions.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor. Every handler reads fields, the DataBinder, the screen and
        ''' the abort flag through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, from GetState, and exposed read-only through CurrentState.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' The dirty value that Main_RefreshControlPermissions last acted on. It starts False, so a
        ''' refresh while nothing is dirty leaves the modal locks alone. Example: the first edit
        ''' turns dirty from False to True and applies the locks once. Later edits while still dirty
        ''' skip that block, and only a refresh that finds everything clean again lifts the locks.
        ''' </summary>
        Private _currentMainValidityAndDependentsDirtyState As Boolean

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus with _cfg.SelectNextControl from the active control, passing False
        ''' and True respectively. F12 and F11 only focus Save or Cancel, and only on the "Main"
        ''' tab. Alt+S and Alt+C also run the click handler, but only when the button's current
        ''' permission is Enabled. The Alt checks come after the plain F-key checks in the ElseIf
        ''' chain.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            ' Focus only. The save itself runs through Alt+S or a click.
                            _cfg.Fields.MainSaveButton.Select()

                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainSaveButton.Select()
                                ' The handler is called directly, with Nothing for sender and
                                ' args, which MainSaveButton_Click does not read. It also
                                ' re-checks the Enabled permission itself.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        'TELRAREL-202 F11 and Alt + C
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            ' As with F12, this only moves focus to Cancel and does not cancel.
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainCancelButton.Select()
                                ' CancelButton_Click either closes an unsaved record or reloads a
                                ' saved one. See that method.
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException hands its own message, parameter text and user message to
                ' the abort. Any other exception is passed on bare.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' This runs in Finally, so the critical-error screen is shown whenever the abort
                ' flag is set, including a flag set before this handler ran.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Each grid is initialised once. It is then reloaded from the DataBinder when the screen
        ''' is not yet initialised, when the grid has unsaved edits, or when its _DATA is not valid.
        ''' A reloaded grid has its dependency permission set to Enabled.
        ''' </summary>
        Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            With _cfg

                ' Initialisation must come before the refresh on the next line, since that line
                ' reads the grid's IsDirty.
                If Not .Fields.ProjectTypeEfficiencyGrid.IsInitialised Then .Fields.ProjectTypeEfficiencyGrid.Initialise()
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ProjectTypeEfficiencyGrid.IsDirty OrElse Not ProjectTypeEfficiencyGrid_DATA.IsValid Then
                    .DataBinder.Refresh_ProjectTypeEfficiencyGrid()
                    .Fields.ProjectTypeEfficiencyGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                End If
                If Not .Fields.ProjectTypeExtensionTypeGrid.IsInitialised Then .Fields.ProjectTypeExtensionTypeGrid.Initialise()
                ' The same three conditions as for the efficiency grid. Each grid is tested on its
                ' own, so one can be reloaded while the other is not.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ProjectTypeExtensionTypeGrid.IsDirty OrElse Not ProjectTypeExtensionTypeGrid_DATA.IsValid Then
                    .DataBinder.Refresh_ProjectTypeExtensionTypeGrid()
                    .Fields.ProjectTypeExtensionTypeGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                End If

            End With
        End Sub

        ''' <summary>
        ''' Writes the row's validity into the hidden ISVALID column so that
        ''' ProjectTypeEfficiencyGrid_IsValid can find invalid rows by scanning Data alone. A
        ''' Nothing row skips that step and only the permissions are refreshed. Passing GridKeyDown
        ''' with this grid's Name leaves this grid usable while the rest of the screen is locked.
        ''' </summary>
        Public Sub ProjectTypeEfficiencyGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If Not row Is Nothing Then
                row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISVALID) = ProjectTypeEfficiencyGrid_RowIsValid(row)
            End If
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridKeyDown, _cfg.Fields.ProjectTypeEfficiencyGrid.Name)
        End Sub

        ''' <summary>
        ''' Same flow as the efficiency grid, using ProjectTypeExtensionTypeGrid_RowIsValid and this
        ''' grid's Name.
        ''' </summary>
        Public Sub ProjectTypeExtensionTypeGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If Not row Is Nothing Then
                row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISVALID) = ProjectTypeExtensionTypeGrid_RowIsValid(row)
            End If
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridKeyDown, _cfg.Fields.ProjectTypeExtensionTypeGrid.Name)
        End Sub

        ''' <summary>
        ''' A row with no ProjectTypeEfficiencyID has not been saved. If it also has no
        ''' ProjectTypeID, the screen's ProjectTypeID is copied in so the new row belongs to this
        ''' project type. Rows that already have an ID are never changed. In add mode the screen's
        ''' ProjectTypeID may itself be empty.
        ''' </summary>
        Public Sub ProjectTypeEfficiencyGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID) Is Nothing Then
                    If row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeID) Is Nothing Then
                        row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeID) = .ProjectTypeID
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' The first block links unsaved rows to the screen's ProjectTypeID, as in the efficiency
        ''' grid.
        ''' </summary>
        Public Sub ProjectTypeExtensionTypeGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID) Is Nothing Then
                    If row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeID) Is Nothing Then
                        row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeID) = .ProjectTypeID
                    End If
                End If

                ' The extension type list is reloaded only when the ExtensionTypeID cell of an
                ' unsaved row is edited. It is filtered by the tax authority selected at that
                ' moment, so a tax authority change takes effect the next time such a cell is
                ' opened.
                If column.ColumnName = Fields.ProjectTypeExtensionTypeGrid_Columns.ExtensionTypeID.ColumnName AndAlso row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID) Is Nothing Then
                    Dim cacheItem As CacheItem = Helpers.RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityIDComboBox.SelectedValue, True, Nothing)
                    ' A failed lookup throws ScreenDataException. This method does not catch it,
                    ' so it goes up to whatever raised the grid event.
                    If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem, False, False)
                    .ProjectTypeExtensionTypeGrid.RebindCombo(cacheItem.Data)
                End If
            End With

        End Sub

        ''' <summary>
        ''' Acts on the grid's CurrentRow, not on the row argument. A row that is not marked as
        ''' added but has no ID is refused with a message. A row whose ID is Nothing or DBNull is
        ''' removed outright. A row with an ID is only flagged through ISDELETED, so clicking twice
        ''' undoes the delete. Example: a saved row with ISDELETED False becomes True on the first
        ''' click and False again on the second.
        ''' </summary>
        Public Sub ProjectTypeEfficiencyGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "PROJECTTYPEEFFICIENCYGRID_DELETEBUTTON"
                        If Not .ProjectTypeEfficiencyGrid.CurrentRow.IsAdded Then
                            If .ProjectTypeEfficiencyGrid.CurrentRow.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                                Exit Sub
                            End If
                        End If

                        ' Only added rows, or non-added rows whose ID is DBNull, reach this test
                        ' with an empty ID. Those are removed because there is no stored record to
                        ' flag.
                        If .ProjectTypeEfficiencyGrid.CurrentRow.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID) Is Nothing OrElse .ProjectTypeEfficiencyGrid.CurrentRow.Value(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectTypeEfficiencyID) Is DBNull.Value Then
                            .ProjectTypeEfficiencyGrid.DeleteCurrentRow()
                        Else
                            .ProjectTypeEfficiencyGrid.CurrentRow.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED) = Not .ProjectTypeEfficiencyGrid.CurrentRow.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED)
                        End If

                        .ProjectTypeEfficiencyGrid.RepaintCurrentRow()
                        ' The grid is marked dirty even when a second click restores a row, so
                        ' Save and the modal locks still treat the grid as changed until it is
                        ' reloaded.
                        .ProjectTypeEfficiencyGrid.IsDirty = True

                        ' Recomputes ISVALID for the current row and refreshes permissions. A
                        ' flagged row is always valid, so flagging an incomplete saved row for
                        ' deletion can let Save become enabled.
                        ProjectTypeEfficiencyGrid_GridChanged(.ProjectTypeEfficiencyGrid, .ProjectTypeEfficiencyGrid.CurrentRow)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Same delete, flag and restore rules as the efficiency grid, applied to the extension
        ''' type grid's CurrentRow and its ID column.
        ''' </summary>
        Public Sub ProjectTypeExtensionTypeGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "PROJECTTYPEEXTENSIONTYPEGRID_DELETEBUTTON"
                        If Not .ProjectTypeExtensionTypeGrid.CurrentRow.IsAdded Then
                            If .ProjectTypeExtensionTypeGrid.CurrentRow.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                                Exit Sub
                            End If
                        End If

                        If .ProjectTypeExtensionTypeGrid.CurrentRow.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID) Is Nothing OrElse .ProjectTypeExtensionTypeGrid.CurrentRow.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.ProjectTypeExtensionTypeID) Is DBNull.Value Then
                            .ProjectTypeExtensionTypeGrid.DeleteCurrentRow()
                        Else
                            .ProjectTypeExtensionTypeGrid.CurrentRow.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED) = Not .ProjectTypeExtensionTypeGrid.CurrentRow.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED)
                        End If

                        .ProjectTypeExtensionTypeGrid.RepaintCurrentRow()
                        .ProjectTypeExtensionTypeGrid.IsDirty = True

                        ProjectTypeExtensionTypeGrid_GridChanged(.ProjectTypeExtensionTypeGrid, .ProjectTypeExtensionTypeGrid.CurrentRow)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Reacts only to clicks on the error button column of a row whose ERRORFLAG converts to
        ''' True. It shows that row's stored error text, or a fixed message when the text is empty.
        ''' Clicks anywhere else do nothing.
        ''' </summary>
        Friend Sub ProjectTypeEfficiencyGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If column.Equals(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ERRORTEXT), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same error-text display as the efficiency grid, using the extension type grid's error
        ''' columns.
        ''' </summary>
        Friend Sub ProjectTypeExtensionTypeGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If column.Equals(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ERRORTEXT), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Like every field handler below, this marks the DataBinder dirty and refreshes
        ''' permissions as ControlValueChanged, which locks the two grids while the edit is unsaved.
        ''' Errors go through the same abort-and-close path as KeyDown.
        ''' </summary>
        Sub DefaultDueDayTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh as above. A cleared selection makes Main_IsValid fail, which disables
        ''' Save.
        ''' </summary>
        Sub DefaultDueMonthIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh as above. An empty value fails Main_IsValid.
        ''' </summary>
        Sub DefaultDueYearOffsetTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh as above. A cleared selection fails Main_IsValid.
        ''' </summary>
        Sub DefaultFilingMethodIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The checkboxes mark the data dirty but are not among the fields that Main_IsValid
        ''' requires.
        ''' </summary>
        Sub HasParentProjectCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh only. This checkbox does not affect validity.
        ''' </summary>
        Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh only. This checkbox does not affect validity.
        ''' </summary>
        Sub IsMultiYearCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh. An empty code fails Main_IsValid.
        ''' </summary>
        Sub ProjectTypeCodeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Dirty and refresh. An empty name fails Main_IsValid.
        ''' </summary>
        Sub ProjectTypeNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Only marks the data dirty. The extension type choices for this tax authority are fetched
        ''' later, when an unsaved row's ExtensionTypeID cell editor opens.
        ''' </summary>
        Sub TaxAuthorityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg
                    .DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The screen counts as dirty if the DataBinder or either grid is dirty. It counts as valid
        ''' only if Main_IsValid and both grid checks pass. Example: a user types a name on a saved
        ''' record, so dirty flips from False to True. The main form becomes modal, other windows
        ''' and both menus go Modal, Delete is disabled, and both grids are locked. Save is enabled
        ''' only if all required fields are filled and neither grid holds an invalid row.
        ''' </summary>
        Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If _cfg.Fields.ProjectTypeEfficiencyGrid.IsDirty Then isDirty = True
                If _cfg.Fields.ProjectTypeExtensionTypeGrid.IsDirty Then isDirty = True
                Dim isValid As Boolean = True
                If Not Main_IsValid() Then
                    isValid = False
                End If
                If Not ProjectTypeEfficiencyGrid_IsValid() Then
                    isValid = False
                End If
                If Not ProjectTypeExtensionTypeGrid_IsValid() Then
                    isValid = False
                End If

                ' The lock block runs only when dirty changes, so repeated keystrokes do not
                ' reapply it. The other branches of the ElseIf below leave a control's lock as it
                ' was.
                If isDirty <> _currentMainValidityAndDependentsDirtyState Then
                    _currentMainValidityAndDependentsDirtyState = isDirty
                    App.MainForm.IsModal = isDirty

                    Dim nonActivePermissionType As Security.PermissionType
                    Dim deletePermissionType As Security.PermissionType
                    If isDirty Then
                        nonActivePermissionType = Security.PermissionType.Modal
                        deletePermissionType = Security.PermissionType.Disabled
                    Else
                        nonActivePermissionType = Security.PermissionType.Enabled
                        deletePermissionType = Security.PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(nonActivePermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActivePermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActivePermissionType
                    ' Delete is disabled rather than made Modal while edits are pending. It
                    ' returns to Enabled when everything is clean.
                    .DeleteButton.ControlPermissions.ModalPermissionType = deletePermissionType

                    ' Which controls get locked depends on where the edit came from. A grid edit
                    ' locks the other grid and every main field but leaves the edited grid usable.
                    ' A field edit locks only the two grids. A button click, as from Cancel, and
                    ' the reload after a Cancel or Save apply the lock, or lift it, on everything.
                    If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.GridKeyDown Then
                        ' Locks every grid except the one named, so the grid being edited stays
                        ' usable.
                        Main_SetScreenGridModalPermissionType(gridName, nonActivePermissionType)
                        .DefaultDueDayTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultDueMonthIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultDueYearOffsetTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultFilingMethodIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .HasParentProjectCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .IsActiveCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .IsMultiYearCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeCodeTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeNameTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .TaxAuthorityIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                    ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.ControlValueChanged Then
                        .ProjectTypeEfficiencyGrid.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeExtensionTypeGrid.ControlPermissions.ModalPermissionType = nonActivePermissionType
                    ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.ButtonClick OrElse userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Retrieval Then
                        .ProjectTypeEfficiencyGrid.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeExtensionTypeGrid.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultDueDayTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultDueMonthIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultDueYearOffsetTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .DefaultFilingMethodIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .HasParentProjectCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .IsActiveCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .IsMultiYearCheckBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeCodeTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .ProjectTypeNameTextBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                        .TaxAuthorityIDComboBox.ControlPermissions.ModalPermissionType = nonActivePermissionType
                    End If

                End If

                ' Set on every call, not only when dirty changes, so Save follows validity
                ' keystroke by keystroke.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
                ' Cancel stays enabled for a record with no ProjectTypeID even when nothing has
                ' changed, because on such a record CancelButton_Click closes the screen.
                If isDirty OrElse Not .ProjectTypeID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' The grids' permissions are pushed on every call, so their changed
                ' ModalPermissionType takes effect at once.
                .ProjectTypeEfficiencyGrid.ApplyPermissionType()
                .ProjectTypeExtensionTypeGrid.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Matches on literal names, which must equal the Name values that the GridChanged handlers
        ''' pass in. A grid whose Name differs would be locked even while it is the one being
        ''' edited.
        ''' </summary>
        Friend Sub Main_SetScreenGridModalPermissionType(excludeScreenGrid As String, permissionType As Security.PermissionType)
            With _cfg.Fields
                If excludeScreenGrid <> "ProjectTypeEfficiencyGrid" Then
                    .ProjectTypeEfficiencyGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenGrid <> "ProjectTypeExtensionTypeGrid" Then
                    .ProjectTypeExtensionTypeGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With

        End Sub

        ''' <summary>
        ''' Returns False at the first required value that is missing. Seven controls are required:
        ''' three text boxes are checked for a Value of Nothing and four combo boxes for a
        ''' SelectedValue with no value. The three checkboxes are never checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .DefaultDueDayTextBox.Value Is Nothing Then Return False
                If Not .DefaultDueMonthIDComboBox.SelectedValue.HasValue Then Return False
                If .DefaultDueYearOffsetTextBox.Value Is Nothing Then Return False
                If Not .DefaultFilingMethodIDComboBox.SelectedValue.HasValue Then Return False
                If .ProjectTypeCodeTextBox.Value Is Nothing Then Return False
                If .ProjectTypeNameTextBox.Value Is Nothing Then Return False
                If Not .TaxAuthorityIDComboBox.SelectedValue.HasValue Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' A Disabled grid, or one with no Data, counts as valid. Otherwise the local isDirty is
        ''' True when any row's ISVALID is not True. Example: rows flagged True, True and False give
        ''' False. If every row is flagged True but the grid is dirty and has a current row, that
        ''' row is checked again through RowIsValid, and that result decides.
        ''' </summary>
        Public Function ProjectTypeEfficiencyGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ProjectTypeEfficiencyGrid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled OrElse .ProjectTypeEfficiencyGrid.Data Is Nothing Then Return True
                Dim isDirty As Boolean = .ProjectTypeEfficiencyGrid.Data.AsEnumerable().Any(Function(row) Not (row.Field(Of Boolean?)(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISVALID.ColumnName)))
                Dim currentRow As GridRow = .ProjectTypeEfficiencyGrid.CurrentRow(True)
                If Not isDirty AndAlso .ProjectTypeEfficiencyGrid.IsDirty AndAlso Not currentRow Is Nothing Then
                    Return ProjectTypeEfficiencyGrid_RowIsValid(currentRow)
                Else
                    Return Not isDirty
                End If
            End With
        End Function

        ''' <summary>
        ''' Returns False for Nothing. A row flagged ISDELETED is valid whatever its contents.
        ''' Otherwise complexity, team role and hours must be present and hours must not be
        ''' negative. Example: hours of -1 give False, while 0 gives True.
        ''' </summary>
        Public Function ProjectTypeEfficiencyGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.ProjectTypeEfficiencyGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
                If row.ValidationValue(Fields.ProjectTypeEfficiencyGrid_Columns.ProjectComplexityID) Is Nothing Then Return False
                If row.ValidationValue(Fields.ProjectTypeEfficiencyGrid_Columns.TeamRoleID) Is Nothing Then Return False
                If row.ValidationValue(Fields.ProjectTypeEfficiencyGrid_Columns.EfficiencyHours) Is Nothing Then Return False
                If row.ValidationValue(Fields.ProjectTypeEfficiencyGrid_Columns.EfficiencyHours) < 0 Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' Same scan-then-current-row logic as ProjectTypeEfficiencyGrid_IsValid, applied to the
        ''' extension type grid.
        ''' </summary>
        Public Function ProjectTypeExtensionTypeGrid_IsValid() As Boolean
            With _cfg.Fields
                If .ProjectTypeExtensionTypeGrid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled OrElse .ProjectTypeExtensionTypeGrid.Data Is Nothing Then Return True
                Dim isDirty As Boolean = .ProjectTypeExtensionTypeGrid.Data.AsEnumerable().Any(Function(row) Not (row.Field(Of Boolean?)(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISVALID.ColumnName)))
                Dim currentRow As GridRow = .ProjectTypeExtensionTypeGrid.CurrentRow(True)
                If Not isDirty AndAlso .ProjectTypeExtensionTypeGrid.IsDirty AndAlso Not currentRow Is Nothing Then
                    Return ProjectTypeExtensionTypeGrid_RowIsValid(currentRow)
                Else
                    Return Not isDirty
                End If
            End With
        End Function

        ''' <summary>
        ''' A row flagged ISDELETED is valid. Otherwise only ExtensionTypeID is required.
        ''' </summary>
        Public Function ProjectTypeExtensionTypeGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.ProjectTypeExtensionTypeGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
                If row.ValidationValue(Fields.ProjectTypeExtensionTypeGrid_Columns.ExtensionTypeID) Is Nothing Then Return False
                Return True
            End With
        End Function

        ''' <summary>
        ''' The two flags given to State are always opposites, so exactly one of Add and Edit is
        ''' set.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' A missing ProjectTypeID means the record has not been saved. RefreshState treats
                ' that as add mode, where Delete is disabled and the main fields take input.
                Return New State(Not .ProjectTypeID.HasValue, .ProjectTypeID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Builds the State, resets each main control's permissions, sets Delete to Disabled in add
        ''' mode and the ten main fields to ReadOnly in edit mode, and then applies them all. Errors
        ''' go through the same abort-and-close path as the event handlers.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' The controls are reset before the new state is applied, so a Disabled left
                    ' over from add mode does not survive into edit mode.
                    .MainTab.ControlPermissions.ResetState()
                    .DeleteButton.ControlPermissions.ResetState()
                    .DefaultDueDayTextBox.ControlPermissions.ResetState()
                    .DefaultDueMonthIDComboBox.ControlPermissions.ResetState()
                    .DefaultDueYearOffsetTextBox.ControlPermissions.ResetState()
                    .DefaultFilingMethodIDComboBox.ControlPermissions.ResetState()
                    .HasParentProjectCheckBox.ControlPermissions.ResetState()
                    .IsActiveCheckBox.ControlPermissions.ResetState()
                    .IsMultiYearCheckBox.ControlPermissions.ResetState()
                    .ProjectTypeCodeTextBox.ControlPermissions.ResetState()
                    .ProjectTypeNameTextBox.ControlPermissions.ResetState()
                    .TaxAuthorityIDComboBox.ControlPermissions.ResetState()

                    ' In add mode there is no stored record to delete.
                    If _currentState.Add Then
                        .DeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    ' MT-318 The main fields take their values on Add (the reset above lifts their
                    ' ReadOnly design) and cannot be changed once the type is added.
                    If _currentState.Edit Then .DefaultDueDayTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .DefaultDueMonthIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .DefaultDueYearOffsetTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .DefaultFilingMethodIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .HasParentProjectCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .IsMultiYearCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .ProjectTypeCodeTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .ProjectTypeNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.Edit Then .TaxAuthorityIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

                    ' The permissions are pushed to the controls only after every state value is
                    ' set. The two grids are neither reset nor applied here, and their permissions
                    ' come from Main_RefreshControlPermissions.
                    .DeleteButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .DefaultDueDayTextBox.ControlPermissions.ApplyPermissionType()
                    .DefaultDueMonthIDComboBox.ControlPermissions.ApplyPermissionType()
                    .DefaultDueYearOffsetTextBox.ControlPermissions.ApplyPermissionType()
                    .DefaultFilingMethodIDComboBox.ControlPermissions.ApplyPermissionType()
                    .HasParentProjectCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsMultiYearCheckBox.ControlPermissions.ApplyPermissionType()
                    .ProjectTypeCodeTextBox.ControlPermissions.ApplyPermissionType()
                    .ProjectTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxAuthorityIDComboBox.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs only while Save's current permission is Enabled and Main_PreSave returns True. The
        ''' order is fixed: main record, then the efficiency grid, then the extension type grid.
        ''' saveScreenGridsResult starts True, so once the main save succeeds the efficiency grid is
        ''' always saved, but the extension type grid is saved only if that returned True.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim saveMainFormResult As Boolean = True
            Dim saveScreenGridsResult As Boolean = True

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave Then
                        saveMainFormResult = _cfg.DataBinder.Main_Save

                        If saveMainFormResult Then

                            If saveScreenGridsResult Then saveScreenGridsResult = _cfg.DataBinder.ProjectTypeEfficiencyGrid_Save()
                            If .ProjectTypeEfficiencyGrid.HasError Then
                                ' Example: an ErrorCount of 2 gives "2 record(s) could not be
                                ' saved...". The message is stored on the grid and shown only in
                                ' the partial-failure branch below.
                                .ProjectTypeEfficiencyGrid.SaveErrorMessage = $"{.ProjectTypeEfficiencyGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                            Else
                                .ProjectTypeEfficiencyGrid.SaveErrorMessage = Nothing
                            End If

                            If saveScreenGridsResult Then saveScreenGridsResult = _cfg.DataBinder.ProjectTypeExtensionTypeGrid_Save()
                            If .ProjectTypeExtensionTypeGrid.HasError Then
                                ' HasError is read here even when the extension type save above
                                ' was skipped, so the message reflects whatever error state the
                                ' grid already had.
                                .ProjectTypeExtensionTypeGrid.SaveErrorMessage = $"{.ProjectTypeExtensionTypeGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                            Else
                                .ProjectTypeExtensionTypeGrid.SaveErrorMessage = Nothing
                            End If
                        End If
                        ' On full success the whole screen is reloaded through _cfg.Refresh.
                        If saveMainFormResult And saveScreenGridsResult Then
                            _cfg.Refresh()
                        Else
                            ' If the main record saved but a grid did not, only the two grids are
                            ' reloaded and each grid's stored error message is shown. If the main
                            ' save failed, nothing is reloaded or shown here.
                            If saveMainFormResult Then
                                _cfg.DataBinder.Refresh_ProjectTypeEfficiencyGrid()
                                _cfg.DataBinder.Refresh_ProjectTypeExtensionTypeGrid()
                                If .ProjectTypeEfficiencyGrid.HasError Then MessageBoxHelper.ShowOK(.ProjectTypeEfficiencyGrid.SaveErrorMessage, False)
                                If .ProjectTypeExtensionTypeGrid.HasError Then MessageBoxHelper.ShowOK(.ProjectTypeExtensionTypeGrid.SaveErrorMessage, False)
                            End If
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' An unsaved record has nothing to return to, so the data is marked clean, permissions are
        ''' refreshed as ButtonClick and the screen is closed. Clearing IsDirty first lets the
        ''' refresh lift the modal locks, provided neither grid is dirty. A saved record has its
        ''' grid counts reset and is reloaded.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .ProjectTypeID.HasValue Then
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ButtonClick)
                    MainForm.CloseScreen(_cfg)
                Else
                    .ProjectTypeEfficiencyGrid.ResetCounts()
                    .ProjectTypeExtensionTypeGrid.ResetCounts()
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Nothing happens without a Yes.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    ' The screen closes only when DataBinder.Delete returns True. Otherwise the
                    ' record stays open.
                    If _cfg.DataBinder.Delete Then
                        MainForm.CloseScreen(_cfg)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' When focus leaves the grid while it is invalid and the current row is the grid's new
        ''' row, that row is removed, so an unfinished new entry is discarded rather than kept.
        ''' </summary>
        Friend Sub ProjectTypeEfficiencyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If Not ProjectTypeEfficiencyGrid_IsValid() AndAlso Not .ProjectTypeEfficiencyGrid.CurrentRow Is Nothing AndAlso .ProjectTypeEfficiencyGrid.CurrentRow.IsNewRow Then
                    .ProjectTypeEfficiencyGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same rule for the extension type grid: an invalid grid whose current row is the new row
        ''' loses that row when focus leaves.
        ''' </summary>
        Friend Sub ProjectTypeExtensionTypeGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If Not ProjectTypeExtensionTypeGrid_IsValid() AndAlso Not .ProjectTypeExtensionTypeGrid.CurrentRow Is Nothing AndAlso .ProjectTypeExtensionTypeGrid.CurrentRow.IsNewRow Then
                    .ProjectTypeExtensionTypeGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

    End Class

End Namespace
