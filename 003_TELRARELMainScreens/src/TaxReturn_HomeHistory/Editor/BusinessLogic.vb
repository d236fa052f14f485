' Handles events and control state for a screen that lists tax home history entries in a grid. The
' add button, the grid's edit button and a grid double-click all open the TaxHomeHistory editor
' dialog. After that dialog closes, _cfg.Refresh reloads the screen unless the dialog was
' cancelled without row version validation. RefreshState and RefreshState_Grid build a State from
' nullable flags in Fields through GetState, then set state permissions on the add button and the
' grid. Errors in the key and state handlers go to SetAbortAndClose, and a critical error is
' raised when the abort flag is set.
#Region " .NET Imports "

Imports System.ComponentModel

#End Region

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.WEBSERVICE_TYPES
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Main.Helpers.DataSourceProviders
Imports TELRAREL.Main.Screens.TaxHomeHistory.Editor

Namespace TaxReturn_HomeHistory.Editor
    Public Class BusinessLogic

#Region "Private Properties"

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState and exposed through CurrentState; it stays Nothing until
        ''' RefreshState has run once.
        ''' </summary>
        Private _currentState As State

#End Region

#Region "Friend Properties"

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Public Methods"

        ' MAIN_ADDTAXHOMEHISTORYBUTTON_Click
        Public Sub MAIN_ADDTAXHOMEHISTORYBUTTON_Click(sender As System.Object,
                                                   e As System.EventArgs)

            With _cfg.Fields

                ' The spawn parameters carry only the current TaxReturnID, so the dialog opens for
                ' a new entry under this return rather than for an existing one.
                Dim results = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxHomeHistory.Editor.Configuration),
                                               New TELRAREL.Main.Screens.TaxHomeHistory.Editor.SpawnParameters With {
                                                                    .TaxReturnID = _cfg.Fields.TaxReturnID})

                ' A cancelled dialog still triggers a reload when it reports row version
                ' validation, so data that changed underneath is not left on screen.
                If results.Result <> DialogResult.Cancel OrElse results.HasRowVersionValidation Then
                    ' Reload Screen
                    _cfg.Refresh()

                End If

            End With

        End Sub

        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    ' F11 only highlights the cancel button. Alt+C runs the cancel handler, but
                    ' only when the button's current permission is EnabledAllow.
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.
                                                       CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.
                                                                               EnabledAllow Then
                            _cfg.Fields.MainCancelButton.Select()
                            ' The sender and args passed here are Nothing, which
                            ' CancelButton_Click accepts because it never reads them.
                            _cfg.BusinessLogic.CancelButton_Click(Nothing,
                                                                  Nothing)
                        End If

                    End If

                End With

            Catch scrEx As Common.Structures.ScreenDataException

                ' Caught before the general Exception so its message, parameter text and user
                ' message reach SetAbortAndClose separately.
                _cfg.SetAbortAndClose(scrEx,
                                      scrEx.Message,
                                      scrEx.ParameterText,
                                      scrEx.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' Runs whether or not this handler threw, so an abort flag already set on _cfg
                ' also leads to the critical error call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        ' RefreshGrids
        Public Sub RefreshGrids_MainTab(sender As System.Object,
                                        e As EventArgs)

            ' The grid is initialised once, on the first refresh, before its state or data is
            ' touched.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            _cfg.BusinessLogic.RefreshState_Grid()
            ' Data is reloaded only when the screen is not yet initialised, the grid is dirty or
            ' Grid_DATA fails IsValid. Otherwise the grid keeps its current rows and only its
            ' state is reapplied.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.
                                                                              EnabledAllow
            End If

        End Sub

        Public Sub RefreshState_Grid()

            Try
                With _cfg.Fields
                    Dim mainState As State = Me.GetState

                    ' Reset first, so each pass starts fresh and only the checks below decide the
                    ' state permission.
                    .Grid.ControlPermissions.ResetState()

                    ' HasNoTaxHomeHistory comes from GetState comparing HasTaxHomeHistory with
                    ' False, so a Nothing flag does not disable the grid.
                    If mainState.HasNoTaxHomeHistory Then
                        .Grid.
                          ControlPermissions.
                          StatePermissionType = RalnoRo.WinForms.Security.
                                                PermissionType.DisabledEnforce
                    End If

                End With

            Catch scrEx As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(scrEx,
                                      scrEx.Message,
                                      scrEx.ParameterText,
                                      scrEx.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        ' Grid
        Public Sub Grid_ButtonClick(sender As System.Object,
                                    buttonName As String,
                                    row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Only the edit button name is handled; any other button name does nothing.
                Select Case buttonName

                    Case "GRID_EDITTAXHOMEHISTORYBUTTON"

                        ' Rows with no TaxHomeHistoryID are skipped, so the editor is never opened
                        ' without an id.
                        If row.Value(Fields.Grid_Columns.TaxHomeHistoryID) IsNot Nothing Then
                            Dim results = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxHomeHistory.Editor.Configuration),
                                        New TELRAREL.Main.Screens.TaxHomeHistory.Editor.SpawnParameters With {.TaxHomeHistoryID = row.Value(Fields.Grid_Columns.TaxHomeHistoryID)})
                            If results.Result <> DialogResult.Cancel OrElse results.HasRowVersionValidation Then
                                ' Reload Screen
                                _cfg.Refresh()
                            End If
                        End If

                End Select

            End With

        End Sub

        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = Me.GetState

                    .Main_AddTaxHomeHistoryButton.ControlPermissions.ResetState()

                    ' Either check alone disables the add button; both set the same value, so
                    ' their order does not matter.
                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxHomeHistoryButton.
                          ControlPermissions.
                          StatePermissionType = RalnoRo.WinForms.Security.
                                                PermissionType.DisabledEnforce
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxHomeHistoryButton.
                          ControlPermissions.
                          StatePermissionType = RalnoRo.WinForms.Security.
                                                PermissionType.DisabledEnforce
                    End If

                    ' Applied once, after every state check has run, so the button ends in the
                    ' combined result.
                    .Main_AddTaxHomeHistoryButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch scrEx As Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(scrEx,
                                      scrEx.Message,
                                      scrEx.ParameterText,
                                      scrEx.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        Public Sub CancelButton_Click(sender As System.Object,
                                      e As System.EventArgs)

            With _cfg.Fields

                ' DialogResult is set before Close so the code that opened the dialog sees Cancel.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#End Region

#Region "Friend Methods"

        Friend Sub Grid_RowDoubleClick(sender As Object,
                                       row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' A double-click follows the edit button's permission: it opens the edit when the
                ' permission is EnabledAllow. Under EnabledReview it does so only if the button is
                ' neither a data action nor modal.
                If Fields.Grid_Columns.EditTaxHomeHistoryButton.ControlPermissions.CurrentPermissionType =
                      RalnoRo.WinForms.Security.PermissionType.EnabledAllow OrElse
                      (Fields.Grid_Columns.EditTaxHomeHistoryButton.ControlPermissions.CurrentPermissionType =
                      RalnoRo.WinForms.Security.PermissionType.EnabledReview _
                      AndAlso Not Fields.Grid_Columns.EditTaxHomeHistoryButton.IsDataAction _
                      AndAlso Not Fields.Grid_Columns.EditTaxHomeHistoryButton.ControlPermissions.IsModal) Then

                    Grid_ButtonClick(sender,
                                     "GRID_EDITTAXHOMEHISTORYBUTTON",
                                     row)

                End If

            End With

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Arguments are passed to State by position. The first compares HasTaxHomeHistory with
        ''' False, and the other two compare their flags with True, so a Nothing flag produces False
        ''' in each position.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxHomeHistory,
                                                                          New Nullable(Of Boolean)(False)),
                                 Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality,
                                                                          New Nullable(Of Boolean)(True)),
                                 Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal,
                                                                          New Nullable(Of Boolean)(True)))

            End With

        End Function

#End Region

    End Class

End Namespace
