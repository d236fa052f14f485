' Screen logic for the TaxFBAR editor, which reacts to field changes, key presses and the branch
' address button. Handlers update bound fields, mark the data binder dirty and refresh control
' permissions and state. Every handler works through the shared configuration object, which
' carries the fields, data binder, screen and business logic. The branch full address and the
' spouse flag are looked up in the data layer by ID. Every handler except the address button wraps
' its work so that an exception sets the configuration's abort-and-close flag, and a set flag then
' reports a critical screen error to the main form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Messaging
Imports TELRAREL.Common
Imports TELRAREL.Common.Screens.TaxFBAR.Editor
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Simple
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.Employment
Imports RalnoRo.Framework.Exceptions
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Layout.Screens

Namespace TaxFBAR.Editor
    Partial Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration, fixed at construction and used by every handler for fields,
        ''' binder, focus and error handling.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Private _currentState As State
        ''' <summary>
        ''' Exposed read-only within the assembly; none of the members here assign _currentState.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region " Constructors "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

        ''' <summary>
        ''' Opens the address editor dialog seeded with the current branch address ID, and copies
        ''' back the resulting ID unless the dialog was cancelled.
        ''' </summary>
        Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Address.Editor.Configuration), New TELRAREL.Main.Screens.Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.BranchAddressID})
                Dim addressFields = DirectCast(result.Fields, TELRAREL.Main.Screens.Address.Editor.Fields)

                ' Cancel leaves BranchAddressID and the dirty flag untouched; OK or any other
                ' result is treated as accepting the edited address.
                Select Case result.Result
                    Case DialogResult.Cancel

                    Case Else
                        .BranchAddressID = addressFields.AddressID
                        ' Called directly because setting the ID in code is not relied on to
                        ' refresh the displayed full address.
                        Me._cfg.BusinessLogic.BranchAddressID_TextChanged(sender, e)
                        ' Dirty is set before refreshing permissions, so the refresh runs against
                        ' the already-dirty binder.
                        Me._cfg.DataBinder.IsDirty = True
                        Me._cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Any, Nothing)
                End Select
            End With

        End Sub

        ''' <summary>
        ''' Keyboard shortcuts: F7 and F8 move focus between controls in opposite directions, F12
        ''' and F11 only highlight Save and Cancel, and Alt+S or Alt+C actually trigger them.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S saves only when the Save button currently has Edit permission, so
                        ' the shortcut cannot bypass a disabled button.
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' The save handler is invoked with no sender or event args, so it must
                            ' not depend on them.
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Same guard as Alt+S, applied to the Cancel button's permission.
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If


                End With

            Catch se As Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user-facing message along,
                ' while any other exception is recorded with only the exception itself.
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Reads the shared flag on the configuration rather than a local result, so a
                ' critical error is raised whenever that flag is set when the handler ends.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Keeps the read-only full-address box in step with BranchAddressID.
        ''' </summary>
        Public Sub BranchAddressID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    If .BranchAddressID.HasValue Then
                        ' With an ID present, the FULLADDRESS value is fetched from the address
                        ' data layer, and a failed lookup ends in the catch blocks.
                        .BranchFullAddressTextBox.Value = RENNONOR.DataLayer.Address.[Get](.BranchAddressID, Nothing).GetSingleValue(Of System.String)(Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
                    Else
                        ' With no ID, the box is blanked instead of keeping the previous address.
                        .BranchFullAddressTextBox.Value = Nothing
                    End If
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Derives InclSpouse_IsNo from the linked tax return.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    If .TaxReturnID.HasValue Then
                        .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.[Get](.TaxReturnID, Nothing).GetSingleValue(Of System.Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        ' With no tax return ID the flag defaults to False rather than Nothing.
                        .InclSpouse_IsNo = False
                    End If
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Any edit of the cash amount marks the screen dirty and re-evaluates which controls are
        ''' enabled.
        ''' </summary>
        Public Sub AccountCashAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Any, Nothing)
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Mirrors the cash amount handler for a change of account currency.
        ''' </summary>
        Public Sub AccountCurrencyIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Any, Nothing)
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Both checks clear the cash amount, so the amount is emptied on every change of this
        ''' selection, whether or not a value is now selected.
        ''' </summary>
        Public Sub AccountHoldsYearEndCashYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    If Not .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .AccountCashAmtTextBox.Value = Nothing
                    End If

                    If .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .AccountCashAmtTextBox.Value = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Any, Nothing)
                    ' RefreshState runs after the permission refresh, once the cleared amount and
                    ' dirty flag are in place.
                    Me.RefreshState()
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Both checks reset the year-end cash answer, so any change to the shares answer clears
        ''' the dependent cash question as well.
        ''' </summary>
        Public Sub AccountIncludesSharesYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try
                With _cfg.Fields
                    If Not .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Any, Nothing)
                    ' As in the year-end cash handler, dirty marking, permission refresh and state
                    ' refresh follow the field reset in that order.
                    Me.RefreshState()
                End With

            Catch se As Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText,
                                        se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

    End Class

End Namespace
