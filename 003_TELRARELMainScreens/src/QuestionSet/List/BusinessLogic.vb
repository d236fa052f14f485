' Handles key presses, grid events, validation and Save/Cancel for the question set grid, reaching
' every control and the data binder through the Configuration given to the constructor. An edit
' reaches Grid_GridChanged, which stores the row's validity in COLUMN_ISVALID and then calls
' Grid_RefreshControlPermissions. That method reads IsDirty and Grid_IsValid to decide modality
' and whether Save and Cancel are enabled. _lastIsModal is the state shared between calls, so the
' main form changes only when modality flips. Save goes through DataBinder.Grid_Save, and both
' Save and Cancel end in a refresh.
Imports RalnoRo
Imports RalnoRo.WinForms

Namespace QuestionSet.List
  ''' <summary>
  ''' Event handlers of the editable grid list: filters, grid validation, save and cancel, and the
  ''' modal lock while the grid holds unsaved edits.
  ''' </summary>
  Public Class BusinessLogic
    ''' <summary>
    ''' Owns Fields, DataBinder and the abort state; every handler reads and reports through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to Save or Cancel on the Grid tab, while Alt+S and Alt+C also
    ''' run the matching click handler.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        If e.KeyCode = Keys.F12 Then
          If _cfg.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
        ElseIf (e.Alt = True And e.KeyCode = Keys.S) Then
          ' Alt+S saves at once, but only when Save is enabled and the Grid tab is showing.
          If _cfg.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso _cfg.Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
            ' GridSaveButton_Click reads neither argument and checks again that Save is enabled.
            GridSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          If _cfg.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
        ElseIf (e.Alt = True And e.KeyCode = Keys.C) Then
          If _cfg.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled AndAlso _cfg.Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()
            ' CancelButton_Click has no permission check of its own, so the check on this path
            ' sits in the If above.
            CancelButton_Click(Nothing, Nothing)
          End If
        End If
      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries parameter and user-facing text, so those are passed on;
        ' any other exception is recorded alone.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after both success and failure, but acts only when an abort has been set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' Reloads only on first load, after unsaved edits, or when Grid_DATA.IsValid reports False;
      ' otherwise the rows already shown are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
      End If
    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As WinForms.Controls.Grids.GridRow)
      ' Storing validity on the row lets Grid_IsValid scan stored flags instead of revalidating
      ' every row.
      If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      Grid_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Leave, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_CellEditorInitialised(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          ' Three cases: an existing row with no ID gets a message, an unsaved row with no ID is
          ' removed, and a row with an ID has its delete flag toggled.
          Case "GRID_DELETEBUTTON"
            If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionID) Is Nothing Then
              WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
            ElseIf .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionID) Is DBNull.Value Then
              ' A row without an ID was never saved, so it is removed outright.
              .Grid.DeleteCurrentRow()
            Else
              ' A saved row is only flagged; pressing the button again clears the flag.
              .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            .Grid.RepaintCurrentRow()
            ' Marking the grid dirty and rerunning Grid_GridChanged makes the screen modal and
            ' recalculates Save and Cancel.
            .Grid.IsDirty = True
            Grid_GridChanged(.Grid, .Grid.CurrentRow)
          Case Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
            ' The clicked row is passed on so that it is revalidated after it moves.
            .Grid.SortUp()
            Grid_GridChanged(sender, row)
          Case Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
            .Grid.SortDown()
            Grid_GridChanged(sender, row)
        End Select
      End With
    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
      ' Only a click on the error button of a row whose error flag is set shows anything.
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
        Else
          WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Modal state last pushed to the main form; it starts False, so the first dirty grid triggers
    ''' the switch.
    ''' </summary>
    Private _lastIsModal As Boolean

    Public Sub Grid_RefreshControlPermissions(userInteractionType As WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim modalPermissionType As WinForms.Security.PermissionType
        Dim modalPermissionType_FilterPanel As WinForms.Security.PermissionType

        ' Unsaved edits make the screen modal.
        Dim _isModal As Boolean = .Grid.IsDirty
        Dim _gridIsValid As Boolean = Me.Grid_IsValid

        ' Window, menu and main form modality are reapplied only on a change, so repeated calls
        ' while dirty leave them alone.
        If _isModal <> _lastIsModal Then
          _lastIsModal = _isModal
          Base.App.MainForm.IsModal = _isModal
          If _isModal Then
            modalPermissionType = WinForms.Security.PermissionType.HideParent
            modalPermissionType_FilterPanel = WinForms.Security.PermissionType.Disabled
          Else
            modalPermissionType = WinForms.Security.PermissionType.Enabled
            modalPermissionType_FilterPanel = WinForms.Security.PermissionType.Enabled
          End If
          Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
          Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
        End If
        ' Save needs pending edits and a valid grid; Cancel needs only pending edits.
        If _isModal AndAlso _gridIsValid Then
          .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
        End If
        If _isModal Then
          .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
        End If
        .Grid.ApplyPermissionType()
      End With
    End Sub

    Public Function Grid_IsValid() As Boolean
      With _cfg.Fields
        ' A disabled grid or one with no data counts as valid, so it never blocks Save.
        If .Grid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True
        ' Any row whose stored COLUMN_ISVALID is False makes the grid invalid.
        Dim _anyInvalidRows As Boolean = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
        Dim _currentRow As WinForms.Controls.Grids.GridRow = .Grid.CurrentRow(True)
        ' The current row of a dirty grid is checked again from its live values.
        If Not _anyInvalidRows AndAlso .Grid.IsDirty AndAlso _currentRow IsNot Nothing Then Return Grid_RowIsValid(_currentRow)
        ' A clean grid, or a dirty one with no current row, is judged by the stored flags alone.
        Return Not _anyInvalidRows
      End With
    End Function

    Public Function Grid_RowIsValid(row As WinForms.Controls.Grids.GridRow) As Boolean
      If row Is Nothing Then Return False
      ' A row marked for deletion is always valid.
      If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True
      ' Both the section and the question text are required, so a row with text but no section
      ' fails.
      If row.ValidationValue(Fields.Grid_Columns.ReportSectionID) Is Nothing Then Return False
      If row.ValidationValue(Fields.Grid_Columns.QuestionText) Is Nothing Then Return False
      Return True
    End Function

    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Guards both the button click and the Alt+S path.
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Enabled Then Exit Sub
        Dim _success As Boolean = _cfg.DataBinder.Grid_Save()
        If .Grid.HasError Then
          ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved...".
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          .Grid.SaveErrorMessage = Nothing
        End If
        ' After a failure only the grid is reloaded, so rows keep their error icons.
        If _success Then
          ' A full Refresh reloads the grid and recalculates permissions and modality.
          _cfg.Refresh()
        Else
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      ' Edits are discarded by refreshing; the grid is still dirty, so RefreshGrids_GridTab
      ' reloads it from the data binder.
      _cfg.Refresh()
    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' An invalid new row is dropped when focus leaves the grid, so it does not keep the screen locked.
        If Not Me.Grid_IsValid AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then .Grid.DeleteCurrentRow()
      End With
    End Sub

  End Class
End Namespace
