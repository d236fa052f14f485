' Handles the Rental Expenses screen's events and decides which of its controls are visible. A
' change of the filter combo and the outer Refresh both lead into RefreshGrids_MainTab. That
' method checks the filters, sets the grid's state permissions through RefreshState_Grid and
' rebinds grid data only when needed, while RefreshState does the same job for the add button. The
' add and edit actions open the TaxPropertyExpense editor as a dialog and refresh this screen when
' it returns. Each handler that can fail passes the exception to SetAbortAndClose and, if the
' abort flag is then set, raises a critical screen error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxPropertyExpense

Namespace TaxReturn_PropertyExpense.Editor
  Public Class BusinessLogic

#Region " State "

    ''' <summary>
    ''' Configuration.Initialise passes itself in here, so every method reads and changes the same
    ''' fields, data binder, caches and flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot last stored by RefreshState; RefreshState_Grid builds its own fresh local snapshot
    ''' instead of reading this one.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State

    Public Sub New(ByVal config As Configuration)
      _cfg = config

    End Sub

#End Region

#Region " Control Events "


    ''' <summary>
    ''' Opens the expense editor with the selected property filter and this return's ID. A result
    ''' other than Cancel refreshes this screen so the grid shows the change, and so does a
    ''' cancelled dialog that reports row-version validation.
    ''' </summary>
    Public Sub MAIN_ADDTAXPROPERTYEXPENSEBUTTON_Click(sender As System.Object, e As System.EventArgs)
      Dim F As Fields = _cfg.Fields

      Dim res As RalnoRo.WinForms.Layout.Screens.ScreenResult
      res = App.MainForm.OpenDialog(GetType(TaxPropertyExpense.Editor.Configuration), New TaxPropertyExpense.Editor.SpawnParameters() With {.TaxPropertyID = _cfg.Fields.Main_TaxPropertyIDFilterComboBox.SelectedValue, .TaxReturnID = _cfg.Fields.TaxReturnID})
      If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
        _cfg.Refresh()
      End If

    End Sub

    ''' <summary>
    ''' F11 only highlights the cancel button. Alt+C acts as a click on it, but only when its
    ''' permission is Enabled, so a hidden or read-only cancel button ignores the shortcut.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg

          If e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)

            End If
          End If

        End With

      Catch ex As ScreenDataException
        ' Screen data errors pass on their own parameter text and user message; any other
        ' exception is recorded with the defaults.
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
    ''' Returns at once while Configuration is loading the tab filters, or while a filter handler
    ''' has its tally raised, so nested events do not refresh a half-set screen. With valid filters
    ''' the grid is initialised once and its state permissions are set. Data is rebound only on the
    ''' first showing, for a dirty grid or when the cached data is invalid. Invalid filters clear
    ''' the grid and hide it through its dependency permission.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As System.EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress Then Return
      If _cfg.TabFilterEventTally.HasEvents Then Return

      If _cfg.DataBinder.MainTabFilters_IsValid() Then
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        _cfg.BusinessLogic.RefreshState_Grid()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_Grid()
          _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

      Else
        _cfg.Fields.Grid.Clear()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If

    End Sub

    ''' <summary>
    ''' Resets the permissions and then works out the hidden states again from the current field
    ''' values. Either an invalid nationality or a final return status is enough to hide the edit
    ''' column. The prior-year column is hidden when there is no proforma data.
    ''' </summary>
    Public Sub RefreshState_Grid()
      Try
        With _cfg.Fields
          Dim gridState As State = GetState() ' must update with new values


          .Grid.ControlPermissions.ResetState()

          .Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.ResetState()
          .Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.ResetState()

          If gridState.HasNoTaxPropertyExpense Then
            .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If gridState.HasNoProformaData Then
            .Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If gridState.IsNotValidNationality Then
            .Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If gridState.TaxReturnStatusID_IsFinal Then
            .Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          .Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.ApplyPermissionType()
          .Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.ApplyPermissionType()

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

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields

        Select Case buttonName
          Case "GRID_EDITTAXPROPERTYEXPENSEBUTTON"
            ' Rows without an expense ID are ignored, so no dialog opens for them.
            If row.Value(.Grid_Columns.TaxPropertyExpenseID) IsNot Nothing Then
              Dim res = App.MainForm.OpenDialog(GetType(TaxPropertyExpense.Editor.Configuration), New TaxPropertyExpense.Editor.SpawnParameters() With {.TaxPropertyExpenseID = row.Value(Fields.Grid_Columns.TaxPropertyExpenseID)})
              If res.Result <> DialogResult.Cancel OrElse res.HasRowVersionValidation Then
                _cfg.Refresh()

              End If
            End If

        End Select

      End With
    End Sub

    ''' <summary>
    ''' A double-click stands in for the edit button only when that button is Enabled, or when it is
    ''' in Edit mode and is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As GridRow)
      With _cfg.Fields

        If (.Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) OrElse
            (.Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit AndAlso
             Not .Grid_Columns.EditTaxPropertyExpenseButton.IsDataAction AndAlso
             Not .Grid_Columns.EditTaxPropertyExpenseButton.ControlPermissions.IsModal) Then

          Grid_ButtonClick(sender, "GRID_EDITTAXPROPERTYEXPENSEBUTTON", row)
        End If

      End With
    End Sub

    Public Sub Main_TaxPropertyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim F As Fields = _cfg.Fields
      Try

        ' The tally stays raised while the cached grid data is cleared, so any handler that
        ' reaches RefreshGrids_MainTab in that window returns at once. After the decrement, the
        ' explicit call below does a single refresh.
        _cfg.TabFilterEventTally.Increment()
        Grid_DATA.CacheItem = Nothing
        _cfg.TabFilterEventTally.Decrement()

        _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)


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

#Region " Refresh "

    ''' <summary>
    ''' Values are passed in the State constructor's order. The first two are matched against False,
    ''' which turns the Has fields into the HasNo flags: a HasProformaData of False gives
    ''' HasNoProformaData True.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(.HasProformaData.ExactMatch(False), .HasTaxPropertyExpense.ExactMatch(False), .IsNotValidNationality.ExactMatch(True), .TaxReturnStatusID_IsFinal.ExactMatch(True))
      End With

    End Function


    ''' <summary>
    ''' Skipped while the tab filters are loading. Stores the snapshot in CurrentState, then hides
    ''' the add button under the same two conditions that hide the grid's edit column.
    ''' </summary>
    Public Sub RefreshState()
      Try
        If _cfg.IsScreenTabFilterRefreshInProgress Then Return

        With _cfg.Fields

          _currentState = GetState()

          .Main_AddTaxPropertyExpenseButton.ControlPermissions.ResetState()

          If _currentState.IsNotValidNationality Then
            .Main_AddTaxPropertyExpenseButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .Main_AddTaxPropertyExpenseButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          .Main_AddTaxPropertyExpenseButton.ControlPermissions.ApplyPermissionType()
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

#End Region

    ''' <summary>
    ''' DialogResult is set to Cancel before Close so the value returned to the opener is Cancel.
    ''' KeyDown also calls this with Nothing arguments.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With
    End Sub

  End Class
End Namespace
