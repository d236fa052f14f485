' Handles the user actions and visibility rules of the rental-period list screen: opening the
' period editor dialog to add or edit a row, keyboard shortcuts, filter changes and grid
' refreshes. Every handler works through the shared Configuration in _cfg to reach fields, the
' data binder and the dialog. A filter change clears the grid cache and then calls
' RefreshGrids_MainTab. That method initialises the grid, recomputes row-button permissions
' through RefreshState_Grid and reloads data when needed. RefreshState and RefreshState_Grid build
' a State snapshot from screen fields and hide buttons from it, and failures go to
' SetAbortAndClose and are escalated in Finally.
#Region " Imports "

Imports Telerik.WinControls.UI

Imports TELRAREL.Main.Screens.TaxCapitalGainPropertyRentalPeriod.Editor
Imports TELRAREL.Common.Helpers

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Screens.TaxReturn_CapitalGainPropertyRentalPeriod.Editor.BusinessLogic
Imports RalnoRo.WinForms.Controls.Grids


#End Region

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Owning screen configuration, given in the constructor; all methods read fields, flags and
    ''' collaborators through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Snapshot stored by RefreshState on each pass; it keeps its default until RefreshState has
    ''' run outside a tab filter refresh.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the period editor for a new row, seeded with the property chosen in the filter combo
    ''' and the screen's tax return ID. The list is refreshed unless the dialog was cancelled, but a
    ''' result carrying row-version validation forces the refresh even after Cancel.
    ''' </summary>
    Public Sub MAIN_ADDTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxCapitalGainPropertyRentalPeriod.Editor.Configuration), New TaxCapitalGainPropertyRentalPeriod.Editor.SpawnParameters() With {.TaxCapitalGainPropertyID = _cfg.Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue, .TaxReturnID = _cfg.Fields.TaxReturnID})
        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' F11 highlights the Cancel button. Alt+C runs the same path as clicking Cancel, but only when
    ''' the button's current permission is Modify, so a read-only or hidden Cancel cannot be
    ''' triggered from the keyboard.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F11 Then
            ' Ensure that the CANCEL Button is of standard Size
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modify Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        ' Data exceptions pass their message, parameter text and user message, while other
        ' exceptions pass only the exception and the handler name. Finally then escalates to the
        ' main form whenever the abort flag is set.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "KeyDown")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, , , , , , "KeyDown")
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

      ' Skipped while Configuration.Refresh is rebuilding tab filters or while a filter handler
      ' still has its tally raised. This way the grid refreshes once after the filters settle, not
      ' once per intermediate event.
      If Not _cfg.IsScreenTabFilterRefreshInProgress _
      AndAlso Not _cfg.TabFilterEventTally.HasEvents _
      Then

        ' With invalid filters the grid is emptied and hidden instead of loaded.
        If _cfg.DataBinder.MainTabFilters_IsValid() Then

          If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
          ' Button permissions are recomputed on every pass, even when data is not reloaded.
          _cfg.BusinessLogic.RefreshState_Grid()
          ' Data is reloaded on the first pass, when the grid holds edits, or when Grid_DATA is
          ' not valid. For example, the filter handler clears that cache before calling here, so
          ' Refresh_Grid runs and the grid is set back to Modify.
          If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modify
          End If

        Else

          _cfg.Fields.Grid.Clear()
          _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden

        End If
      End If
    End Sub

    Public Sub RefreshState_Grid()
      Try
        With _cfg.Fields
          ' Permissions are reset before the rules run, so a hide from an earlier state does not
          ' linger once its condition clears.
          Dim gridState As State = GetState()

          ' Clear
          .Grid.ControlPermissions.ResetState()
          Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.ResetState()

          ' Any one true flag is enough to hide. For example, a final return with a valid
          ' nationality still hides the edit button.
          If gridState.HasNoTaxCapitalGainPropertyRental Then .Grid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If gridState.IsNotValidNationality Then Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If gridState.TaxReturnStatusID_IsFinal Then Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.ApplyPermissionType()


        End With
      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "RefreshState_Grid")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, , , , , , "RefreshState_Grid")
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName

          Case "GRID_EDITTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON"
            ' Rows without a period ID are ignored, so the editor is opened only for an existing
            ' period.
            If row(Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID) IsNot Nothing Then
              Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxCapitalGainPropertyRentalPeriod.Editor.Configuration), New TaxCapitalGainPropertyRentalPeriod.Editor.SpawnParameters() With {.TaxCapitalGainPropertyRentalPeriodID = row(Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID)})
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
            End If

        End Select
      End With
    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' A double-click acts as the edit button when that button is modifiable. It also does so
        ' when the button is read-only, provided it is neither a data action nor modal; otherwise
        ' nothing happens.
        If Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modify OrElse
          (Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Read AndAlso Not Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.IsModal) Then _
            Grid_ButtonClick(sender, "GRID_EDITTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON", row)
      End With
    End Sub

    Public Sub Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          'TAB_MAIN_FILTER
          _cfg.TabFilterEventTally.Increment()

          ' DEPENDENT_DATAs
          Grid_DATA.CacheItem() = Nothing


          ' The tally is raised while the cache is cleared, so any refresh triggered meanwhile is
          ' skipped by RefreshGrids_MainTab. It must be lowered before the explicit refresh below,
          ' or that call would be skipped too.
          _cfg.TabFilterEventTally.Decrement()

          _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
        End With
      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, , , , , , "Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Each flag is GeneralHelpers.ExactMatch of a screen field against a fixed Boolean.
    ''' HasNoTaxCapitalGainPropertyRental tests the rental field against False, while the other two
    ''' test against True.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(HasNoTaxCapitalGainPropertyRental:=GeneralHelpers.ExactMatch(.HasTaxCapitalGainPropertyRental, False), IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, True), TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
      End With
    End Function

    Public Sub RefreshState()
      Try
        ' Returns before touching CurrentState during a tab filter refresh; Configuration.Refresh
        ' clears that flag before it calls this.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Return
        With _cfg.Fields
          _CurrentState = GetState()

          ' Clear
          .Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.ResetState()

          ' The nationality and final-status flags each hide the add button, and
          ' ApplyPermissionType then pushes the combined result to the control.
          If CurrentState.IsNotValidNationality = True Then .Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If CurrentState.TaxReturnStatusID_IsFinal = True Then .Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          .Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.ApplyPermissionType()


        End With
      Catch ex As TELRAREL.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "RefreshState")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, , , , , , "RefreshState")
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' DialogResult is set before Close, so whoever opened the dialog receives Cancel as its
        ' result.
        CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
        CType(_cfg.DialogForm, Form).Close()
      End With
    End Sub

  End Class

End Namespace
