' Drives the gift section of a tax-return editor screen, reacting to key presses, add buttons,
' grid-row edit actions and three yes/no answer combo boxes. Every handler works through the
' shared configuration object, which holds the fields, the data binder, the dialog form and the
' refresh and abort flags. Control access is set in layers. Main_RefreshControlPermissions sets
' modal permissions from the data binder's dirty flag, while RefreshState and the per-grid
' RefreshState methods set state permissions from a State snapshot built by GetState. Child gift
' editors open as modal dialogs, and afterwards the whole screen or a single grid reloads
' depending on the dialog result and on unsaved edits.
Imports RalnoRo.WinForms

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Imports TELRAREL.Main.Screens.TaxGift_FromCorp.Editor
Imports TELRAREL.Main.Screens.TaxGift_FromPerson.Editor
Imports TELRAREL.Main.Screens.TaxGift_ToPerson.Editor

Namespace TaxReturn_Gift.Editor

  ''' <summary>
  ''' Keeps no screen data of its own beyond the last State snapshot; every read and write goes
  ''' through the configuration passed to the constructor.
  ''' </summary>
  Public Class BusinessLogic

#Region " Private Class Variables "

    ''' <summary>
    ''' Set once in the constructor and used by every handler for fields, data binding, dialogs and
    ''' abort handling.
    ''' </summary>
    Private ReadOnly _cfg As TaxReturn_Gift.Editor.Configuration
    ''' <summary>
    ''' Last snapshot stored by RefreshState; the per-grid RefreshState methods build their own
    ''' snapshot and leave this one untouched.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Reflects the controls as they were at the most recent RefreshState call, not necessarily
    ''' their current values.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Only stores the configuration; no state is computed until RefreshState runs.
    ''' </summary>
    Public Sub New(config As TaxReturn_Gift.Editor.Configuration)
      _cfg = config

    End Sub

    ''' <summary>
    ''' Opens the TaxGift_FromCorp editor with only the current TaxReturnID, unlike the row edit
    ''' buttons, which pass a TaxGiftID.
    ''' </summary>
    Public Sub MAIN_ADDTAXGIFT_FROMCORPBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
          RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_FromCorp.Editor.Configuration),
                                                             New TaxGift_FromCorp.Editor.SpawnParameters With {
                                                                                                 .TaxReturnID = _cfg.Fields.TaxReturnID
                                                                                                }
                                                           )

        ' While the binder is dirty nothing is reloaded at all, so unsaved answers on this screen
        ' survive, but the grids also keep their old rows until a later refresh.
        If Not _cfg.DataBinder.IsDirty Then

          ' Only reload if we haven't cancelled out of the child screen, or if there's been a RowVersion validation error
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then

            ' Refresh the data on return
            _cfg.Refresh()
          End If
        End If
      End With

    End Sub

    ''' <summary>
    ''' Same flow as the FromCorp add button, opening the TaxGift_FromPerson editor for this return.
    ''' </summary>
    Public Sub MAIN_ADDTAXGIFT_FROMPERSONBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
          RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_FromPerson.Editor.Configuration),
                                                             New TaxGift_FromPerson.Editor.SpawnParameters With {
                                                                                                 .TaxReturnID = _cfg.Fields.TaxReturnID
                                                                                                }
                                                           )

        If Not _cfg.DataBinder.IsDirty Then

          ' Only reload if we haven't cancelled out of the child screen, or if there's been a RowVersion validation error
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then

            ' Refresh the data on return
            _cfg.Refresh()
          End If
        End If
      End With

    End Sub

    ''' <summary>
    ''' Same flow as the FromCorp add button, opening the TaxGift_ToPerson editor for this return.
    ''' </summary>
    Public Sub MAIN_ADDTAXGIFT_TOPERSONBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
          RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_ToPerson.Editor.Configuration),
                                                             New TaxGift_ToPerson.Editor.SpawnParameters With {
                                                                                                 .TaxReturnID = _cfg.Fields.TaxReturnID
                                                                                                }
                                                           )

        If Not _cfg.DataBinder.IsDirty Then

          ' Only reload if we haven't cancelled out of the child screen, or if there's been a RowVersion validation error
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then

            ' Refresh the data on return
            _cfg.Refresh()
          End If
        End If
      End With

    End Sub

    ''' <summary>
    ''' F7 and F8 move focus from the active control, with the direction flag False and True
    ''' respectively. F12 and F11 highlight Save and Cancel, and Alt+S or Alt+C select and click
    ''' them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      ' Key has already been pressed
      Try

        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)

          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Mirrors the Full check that MainSaveButton_Click makes itself, so the shortcut acts
            ' only where the button could.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
              .Fields.MainSaveButton.Select()
              ' Passes Nothing for sender and e, and MainSaveButton_Click hands these on to the
              ' custom pre-save method.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' Cancel follows the same rule as Save: the shortcut acts only when the button's
            ' current permission is Full.
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If
        End With

      Catch ex As ScreenDataException
        ' Screen data errors pass their parameter text and user-facing message on; the generic
        ' branch below passes only the exception.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        ' Runs in Finally, so the critical-error report happens whenever the abort flag is set,
        ' whichever branch set it.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Handles each of the three grids in turn. Each grid is initialised once, then its state
    ''' permission is recomputed. Its rows are reloaded only when the screen is not initialised, the
    ''' grid is dirty, or its cached data is no longer valid.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
      With _cfg
        ' Initialise and refresh the [TaxGift_FromCorpGrid] grid
        If Not .Fields.TaxGift_FromCorpGrid.IsInitialised Then
          .Fields.TaxGift_FromCorpGrid.Initialise()
        End If


        ' Set the state for the current screen and grid.
        .BusinessLogic.RefreshState_TaxGift_FromCorpGrid()

        ' When none of these holds, the grid keeps its current rows and its dependency permission
        ' stays as it was.
        If Not .IsInitialised OrElse .Fields.TaxGift_FromCorpGrid.IsDirty _
           OrElse Not TaxGift_FromCorpGrid_DATA.IsValid Then
          ' Refresh the grid
          .DataBinder.Refresh_TaxGift_FromCorpGrid()

          ' Set the ControlPermission for the grid on the current screen
          .Fields.TaxGift_FromCorpGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full

        End If
        ' Initialise and refresh the [TaxGift_FromPersonGrid] grid
        If Not .Fields.TaxGift_FromPersonGrid.IsInitialised Then
          .Fields.TaxGift_FromPersonGrid.Initialise()
        End If


        ' Set the state for the current screen and grid.
        .BusinessLogic.RefreshState_TaxGift_FromPersonGrid()

        ' Same reload rule for the FromPerson grid.
        If Not .IsInitialised OrElse .Fields.TaxGift_FromPersonGrid.IsDirty _
           OrElse Not TaxGift_FromPersonGrid_DATA.IsValid Then
          ' Refresh the grid
          .DataBinder.Refresh_TaxGift_FromPersonGrid()

          ' Set the ControlPermission for the grid on the current screen
          .Fields.TaxGift_FromPersonGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full

        End If
        ' Initialise and refresh the [TaxGift_ToPersonGrid] grid
        If Not .Fields.TaxGift_ToPersonGrid.IsInitialised Then
          .Fields.TaxGift_ToPersonGrid.Initialise()
        End If


        ' Set the state for the current screen and grid.
        .BusinessLogic.RefreshState_TaxGift_ToPersonGrid()

        ' Same reload rule for the ToPerson grid.
        If Not .IsInitialised OrElse .Fields.TaxGift_ToPersonGrid.IsDirty _
           OrElse Not TaxGift_ToPersonGrid_DATA.IsValid Then
          ' Refresh the grid
          .DataBinder.Refresh_TaxGift_ToPersonGrid()

          ' Set the ControlPermission for the grid on the current screen
          .Fields.TaxGift_ToPersonGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full

        End If

      End With
    End Sub

    ''' <summary>
    ''' Takes a fresh State snapshot rather than CurrentState, resets the grid's state permission,
    ''' then restricts it to View when the state reports no FromCorp gifts.
    ''' </summary>
    Public Sub RefreshState_TaxGift_FromCorpGrid()

      ' Establish base permissions levels for this Grid
      Try
        With _cfg.Fields

          'Get the states for the current screen
          Dim state = GetState()

          ' Set the control state permission for this grid on the current screen
          .TaxGift_FromCorpGrid.ControlPermissions.ResetState()

          ' For example, if HasTaxGift_FromCorp is an exact match for False, this flag is True and
          ' the grid goes to View. Otherwise only the reset value applies.
          If state.HasNoTaxGift_FromCorp Then
            .TaxGift_FromCorpGrid.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as RefreshState_TaxGift_FromCorpGrid, driven by HasNoTaxGift_FromPerson for the
    ''' FromPerson grid.
    ''' </summary>
    Public Sub RefreshState_TaxGift_FromPersonGrid()

      ' Establish base permissions levels for this Grid
      Try
        With _cfg.Fields

          'Get the states for the current screen
          Dim state = GetState()

          ' Set the control state permission for this grid on the current screen
          .TaxGift_FromPersonGrid.ControlPermissions.ResetState()

          If state.HasNoTaxGift_FromPerson Then
            .TaxGift_FromPersonGrid.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as RefreshState_TaxGift_FromCorpGrid, driven by HasNoTaxGift_ToPerson for the
    ''' ToPerson grid.
    ''' </summary>
    Public Sub RefreshState_TaxGift_ToPersonGrid()

      ' Establish base permissions levels for this Grid
      Try
        With _cfg.Fields

          'Get the states for the current screen
          Dim state = GetState()

          ' Set the control state permission for this grid on the current screen
          .TaxGift_ToPersonGrid.ControlPermissions.ResetState()

          If state.HasNoTaxGift_ToPerson Then
            .TaxGift_ToPersonGrid.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If


        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ' -----
    ' -- GRID : TaxGift_FromCorpGrid - Row Button clicks
    ' -----
    Public Sub TaxGift_FromCorpGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' Dispatches on the button's name string; a name not matched here does nothing.
        Select Case buttonName
          Case "TAXGIFT_FROMCORPGRID_EDITTAXGIFT_FROMCORPBUTTON"
            ' A row with no TaxGiftID is ignored, so the editor never opens without an ID.
            If row(Fields.TaxGift_FromCorpGrid_Columns.TaxGiftID) IsNot Nothing Then

              ' Passes the row's TaxGiftID instead of the TaxReturnID used by the add buttons.
              Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_FromCorp.Editor.Configuration),
            New TaxGift_FromCorp.Editor.SpawnParameters With {
                                                                   .TaxGiftID = row(Fields.TaxGift_FromCorpGrid_Columns.TaxGiftID)
                                                                  }
                                                                     )

              ' With unsaved answers only the grid is reloaded, so they are kept. It reloads
              ' whenever the editor was not cancelled, or when a RowVersion validation occurred.
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxGift_FromCorpGrid() Else _cfg.Refresh()
              End If

            End If
        End Select

      End With
    End Sub

    ' -----
    ' -- GRID : TaxGift_FromPersonGrid - Row Button clicks
    ' -----
    Public Sub TaxGift_FromPersonGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "TAXGIFT_FROMPERSONGRID_EDITTAXGIFT_FROMPERSONBUTTON"
            ' Same guard: rows without a TaxGiftID do not open the FromPerson editor.
            If row(Fields.TaxGift_FromPersonGrid_Columns.TaxGiftID) IsNot Nothing Then

              Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_FromPerson.Editor.Configuration),
            New TaxGift_FromPerson.Editor.SpawnParameters With {
                                                                   .TaxGiftID = row(Fields.TaxGift_FromPersonGrid_Columns.TaxGiftID)
                                                                  }
                                                                     )

              ' Same reload rule as the FromCorp grid. After a non-cancel result or a RowVersion
              ' validation, a dirty screen reloads only this grid and a clean screen refreshes
              ' fully.
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxGift_FromPersonGrid() Else _cfg.Refresh()
              End If

            End If
        End Select

      End With
    End Sub

    ' -----
    ' -- GRID : TaxGift_ToPersonGrid - Row Button clicks
    ' -----
    Public Sub TaxGift_ToPersonGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "TAXGIFT_TOPERSONGRID_EDITTAXGIFT_TOPERSONBUTTON"
            If row(Fields.TaxGift_ToPersonGrid_Columns.TaxGiftID) IsNot Nothing Then

              Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxGift_ToPerson.Editor.Configuration),
            New TaxGift_ToPerson.Editor.SpawnParameters With {
                                                                   .TaxGiftID = row(Fields.TaxGift_ToPersonGrid_Columns.TaxGiftID)
                                                                  }
                                                                     )

              ' Same reload rule, reloading only the ToPerson grid when the screen is dirty.
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxGift_ToPersonGrid() Else _cfg.Refresh()
              End If

            End If
        End Select

      End With
    End Sub

    ' -----
    ' -- GRID : TaxGift_FromCorpGrid - Row Double Click
    ' -----
    Friend Sub TaxGift_FromCorpGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' A double-click acts like the row's edit button when that button is Full, or ReadOnly but
        ' neither a data action nor modal. For example, at ReadOnly, as
        ' Main_RefreshControlPermissions sets while dirty, the editor can still open. At View it
        ' never does.
        If Fields.TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full _
        OrElse (Fields.TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly _
            AndAlso Not Fields.TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton.IsDataAction _
            AndAlso Not Fields.TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton.ControlPermissions.IsModal) Then
          TaxGift_FromCorpGrid_ButtonClick(sender, "TAXGIFT_FROMCORPGRID_EDITTAXGIFT_FROMCORPBUTTON", row)

        End If

      End With
    End Sub

    ' -----
    ' -- GRID : TaxGift_FromPersonGrid - Row Double Click
    ' -----
    Friend Sub TaxGift_FromPersonGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' Same double-click rule for the FromPerson edit button.
        If Fields.TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full _
        OrElse (Fields.TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly _
            AndAlso Not Fields.TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton.IsDataAction _
            AndAlso Not Fields.TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton.ControlPermissions.IsModal) Then
          TaxGift_FromPersonGrid_ButtonClick(sender, "TAXGIFT_FROMPERSONGRID_EDITTAXGIFT_FROMPERSONBUTTON", row)

        End If

      End With
    End Sub

    ' -----
    ' -- GRID : TaxGift_ToPersonGrid - Row Double Click
    ' -----
    Friend Sub TaxGift_ToPersonGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' Same double-click rule for the ToPerson edit button.
        If Fields.TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full _
        OrElse (Fields.TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly _
            AndAlso Not Fields.TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton.IsDataAction _
            AndAlso Not Fields.TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton.ControlPermissions.IsModal) Then
          TaxGift_ToPersonGrid_ButtonClick(sender, "TAXGIFT_TOPERSONGRID_EDITTAXGIFT_TOPERSONBUTTON", row)

        End If

      End With
    End Sub

    ''' <summary>
    ''' Any change of this answer marks the screen dirty, refreshes modal permissions in
    ''' DataBinderScreen mode, then recomputes state permissions.
    ''' </summary>
    Public Sub GivenGiftYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        ' Establish table permissions levels for this screen

        With _cfg.Fields
          ' Must come first because Main_RefreshControlPermissions reads IsDirty to decide Save,
          ' Cancel and the add-button permissions.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataBinderScreen)

          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the given-gift combo; GetState reads this combo's value for the
    ''' corporate-gift answer flag.
    ''' </summary>
    Public Sub ReceivedCorporateGiftYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        ' Establish table permissions levels for this screen

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataBinderScreen)

          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the given-gift combo; GetState reads this combo's value for the
    ''' received-gift answer flag.
    ''' </summary>
    Public Sub ReceivedGiftYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        ' Establish table permissions levels for this screen

        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataBinderScreen)

          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Sets modal permissions from the binder's dirty flag. The per-control lookups change only
    ''' when the flag flips, while Save, Cancel and the grids are updated on every call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

      ' A Static local in an instance method is kept per instance and starts False. So the block
      ' below runs only when IsDirty differs from the last call, and a first call on a clean
      ' binder skips it.
      Static lastIsDirty As Boolean

      With _cfg.Fields
        ' Establish table permissions levels for this screen

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' Always True here, so Save's modal permission depends on isDirty alone.
        Dim hasSavePermission As Boolean = True

        ' Check all the permission names against the table permissions held by the screen
        If isDirty <> lastIsDirty Then
          lastIsDirty = isDirty

          Dim mainSaveButtonPermissionLookup, cancelButtonPermissionLookup As Security.PermissionType
          ' While dirty, the combos and row edit buttons get ReadOnly and the add buttons View.
          ' When clean again, all of them return to Full.
          If isDirty Then
            mainSaveButtonPermissionLookup = Security.PermissionType.ReadOnly
            cancelButtonPermissionLookup = Security.PermissionType.View

          Else
            mainSaveButtonPermissionLookup = Security.PermissionType.Full
            cancelButtonPermissionLookup = Security.PermissionType.Full

          End If

          ' Combos change only in Main_Initialise and UserClick modes. In DataBinderScreen mode,
          ' which the combo handlers use, the combos keep their permissions, so the combo being
          ' changed is left as it was.
          If (userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Main_Initialise) Then
            .GivenGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
            .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
            .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
          ElseIf (userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.DataBinderScreen) Then
          ElseIf (userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.UserClick) Then
            .GivenGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
            .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
            .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
          End If

          ' The add buttons always take the dirty or clean value, whatever the interaction type.
          .Main_AddTaxGift_FromCorpButton.ControlPermissions.ModalPermissionType = cancelButtonPermissionLookup
          .Main_AddTaxGift_FromPersonButton.ControlPermissions.ModalPermissionType = cancelButtonPermissionLookup
          .Main_AddTaxGift_ToPersonButton.ControlPermissions.ModalPermissionType = cancelButtonPermissionLookup

          ' Check all the permission names against the table permissions held by the "TaxGift_FromCorpGrid" grid
          Fields.TaxGift_FromCorpGrid_Columns.EditTaxGift_FromCorpButton.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
          ' Check all the permission names against the table permissions held by the "TaxGift_FromPersonGrid" grid
          Fields.TaxGift_FromPersonGrid_Columns.EditTaxGift_FromPersonButton.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
          ' Check all the permission names against the table permissions held by the "TaxGift_ToPersonGrid" grid
          Fields.TaxGift_ToPersonGrid_Columns.EditTaxGift_ToPersonButton.ControlPermissions.ModalPermissionType = mainSaveButtonPermissionLookup
        End If

        ' For example, after a combo change, isDirty is True, so Save becomes Full and Cancel's
        ' caption becomes "&Cancel". Once clean, Save goes to View and the caption is reset.
        If (isDirty AndAlso hasSavePermission) Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        ' Cancel stays Full in both cases, so the screen can always be left.
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full


        ' Each grid re-applies its permission types after the edit-button values set above.
        .TaxGift_FromCorpGrid.ApplyPermissionType()
        .TaxGift_FromPersonGrid.ApplyPermissionType()
        .TaxGift_ToPersonGrid.ApplyPermissionType()
      End With

    End Sub

    ''' <summary>
    ''' Builds a State from ten booleans passed by position, so their order must match the State
    ''' constructor's parameter order.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields
        ' An answer flag is True when its combo has no selected value, or when the selected row's
        ' ISYES field is not an exact match for True. OrElse keeps SelectedDataRow from being read
        ' when nothing is selected. For example, both an unanswered combo and a row with ISYES
        ' False give True.
        Return New State(
          (Not .TaxReturnID.HasValue),
          (.TaxReturnID.HasValue),
          (Not .GivenGiftYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.GivenGiftYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
          ExactMatch(.HasTaxGift_FromCorp, False),
          ExactMatch(.HasTaxGift_FromPerson, False),
          ExactMatch(.HasTaxGift_ToPerson, False),
          ExactMatch(.IsNotValidNationality, True),
          (Not .ReceivedCorporateGiftYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.ReceivedCorporateGiftYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
          (Not .ReceivedGiftYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.ReceivedGiftYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
          ExactMatch(.TaxReturnStatusID_IsFinal, True)
          )
      End With

    End Function

    ''' <summary>
    ''' Stores a new snapshot, resets the state permissions of Save, the three combos and the three
    ''' add buttons, applies the state rules, then applies the results.
    ''' </summary>
    Public Sub RefreshState()

      Try
        With _cfg.Fields

          'Get the states for the current screen
          _currentState = GetState()

          ' Reset all the existing states
          .MainSaveButton.ControlPermissions.ResetState()
          .GivenGiftYNAnswerIDComboBox.ControlPermissions.ResetState()
          .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.ResetState()
          .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.ResetState()
          .Main_AddTaxGift_FromCorpButton.ControlPermissions.ResetState()
          .Main_AddTaxGift_FromPersonButton.ControlPermissions.ResetState()
          .Main_AddTaxGift_ToPersonButton.ControlPermissions.ResetState()


          ' Enable/Read-Only/Disable controls based on state

          'State: Tab = "Main" / ControlName = "GivenGiftYNAnswerIDComboBox"
          If _currentState.IsNotValidNationality Then
            ' The combos become ReadOnly when nationality is not valid or the return status is
            ' final. Both rules set the same value, so their order does not matter.
            .GivenGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "GivenGiftYNAnswerIDComboBox"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .GivenGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "ReceivedCorporateGiftYNAnswerIDComboBox"
          If _currentState.IsNotValidNationality Then
            .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "ReceivedCorporateGiftYNAnswerIDComboBox"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "ReceivedGiftYNAnswerIDComboBox"
          If _currentState.IsNotValidNationality Then
            .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "ReceivedGiftYNAnswerIDComboBox"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "MainSaveButton"
          If _currentState.IsNotValidNationality Then
            ' Save follows the same two ReadOnly rules as the combos.
            .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "MainSaveButton"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromCorpButton"
          If _currentState.IsNotValidNationality Then
            ' Each add button goes to View under the nationality and final-status rules, plus the
            ' rule for its own answer.
            .Main_AddTaxGift_FromCorpButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromCorpButton"
          If _currentState.ReceivedCorporateGiftYNAnswerID_IsNotYes Then
            ' For example, a corporate-gift answer that is unanswered or not Yes makes the
            ' FromCorp add button View.
            .Main_AddTaxGift_FromCorpButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromCorpButton"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .Main_AddTaxGift_FromCorpButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromPersonButton"
          If _currentState.IsNotValidNationality Then
            .Main_AddTaxGift_FromPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromPersonButton"
          If _currentState.ReceivedGiftYNAnswerID_IsNotYes Then
            ' A received-gift answer other than Yes makes the FromPerson add button View.
            .Main_AddTaxGift_FromPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_FromPersonButton"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .Main_AddTaxGift_FromPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_ToPersonButton"
          If _currentState.GivenGiftYNAnswerID_IsNotYes Then
            ' The ToPerson add button depends on the given-gift answer rather than a received one.
            .Main_AddTaxGift_ToPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_ToPersonButton"
          If _currentState.IsNotValidNationality Then
            .Main_AddTaxGift_ToPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          'State: Tab = "Main" / ControlName = "Main_AddTaxGift_ToPersonButton"
          If _currentState.TaxReturnStatusID_IsFinal Then
            .Main_AddTaxGift_ToPersonButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

          End If


          ' Apply calls come only after every rule has run, so each control receives its final
          ' state value; Save is applied last.
          .GivenGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .Main_AddTaxGift_FromCorpButton.ControlPermissions.ApplyPermissionType()
          .Main_AddTaxGift_FromPersonButton.ControlPermissions.ApplyPermissionType()
          .Main_AddTaxGift_ToPersonButton.ControlPermissions.ApplyPermissionType()


          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception                                          ' Generic Error
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save's permission is Full and the binder's Main_PreSave returns True.
    ''' AndAlso means Main_PreSave is not called at all without that permission.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim result As Boolean = True
      With _cfg.Fields

        If ( _
              (.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full) _
              AndAlso (_cfg.DataBinder.Main_PreSave()) _
          ) Then

          ' Custom Presave (see "TaxReturn_Gift.Editor.CustomMethods.vb" file for actual code)
          Try

            ' The custom pre-save step can veto the save. A failed result shows its message, if it
            ' has one, and leaves without saving.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
            If (_cfg.CustomMethodResult.Success = False) Then

              If _cfg.CustomMethodResult.HasMessage Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
              End If

              Exit Sub
            End If

          Catch ex As Exception
            ' An exception from the custom step is logged and shown to the user, and the save is
            ' abandoned instead of the exception passing to the caller.
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)

            Exit Sub
          End Try

          ' Save the data
          Dim saved As Boolean = _cfg.DataBinder.Main_Save()

          ' result is never changed from True in this method, so the outcome depends on saved
          ' alone.
          If (saved = True) And (result = True) Then

            ' Close-on-save sets DialogResult OK. Otherwise, unless reset-on-save applies, the
            ' screen is marked uninitialised and reloaded; RefreshGrids_MainTab reads that flag to
            ' force every grid to reload.
            If (_cfg.IsCloseOnSave) Then
              ' Close the form on successful save
              _cfg.DialogForm.DialogResult = DialogResult.OK

            Else
              If _cfg.IsResetOnSave = False Then
                ' Refresh the data after successful save
                _cfg.IsInitialised = False
                ' Copies the field's TaxReturnID into the spawn parameters so the reload targets
                ' the return just saved.
                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                _cfg.Refresh()
              End If

            End If
          End If

          ' Standard Post Save
          If (saved = True) And (result = True) AndAlso (_cfg.IsResetOnSave = True) Then

            ' Refresh the data after successful save
            _cfg.IsInitialised = False
            ' The reset path also marks the screen uninitialised, but reloads with the spawn
            ' parameters unchanged.
            _cfg.Refresh()

          End If

        End If
      End With
    End Sub

    ''' <summary>
    ''' Sets DialogResult to Cancel before closing. Cancel is the same result that the add and edit
    ''' handlers here test to skip refreshing after a child editor.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      ' Pressing cancel sets the result to Cancel by default.

      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With

    End Sub

#End Region

  End Class
End Namespace
