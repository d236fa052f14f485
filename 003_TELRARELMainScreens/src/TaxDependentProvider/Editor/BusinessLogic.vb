' Drives an editor dialog for a single tax dependent provider record, holding the shared
' configuration (fields, data binder, dialog form) that every handler reads and writes. Edit
' handlers mark the data binder dirty and recompute the Save, Cancel and Delete buttons through
' Main_RefreshControlPermissions. Lookup handlers fetch the full address text and two tax-return
' flags from the data layer into the fields. RefreshState turns those fields into a State snapshot
' and locks or hides controls from it, so the tax-return lookup must run before RefreshState for
' its rules to reflect the return. Most handlers route exceptions to SetAbortAndClose and then to
' the screen's critical-error handling.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports Address_Editor = TELRAREL.Main.Screens.[Address].Editor

Namespace TaxDependentProvider.Editor
Public Class BusinessLogic

#Region " Properties "

    ''' <summary>
    ''' Shared screen configuration; every handler reaches fields, the data binder and the dialog
    ''' form through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, so it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Main - Button Events "

    ''' <summary>
    ''' Opens the address editor seeded with the current address ID. On any result other than Cancel
    ''' it copies the returned ID back and refreshes the dependent text. This handler has no Try
    ''' block, so its exceptions reach the caller.
    ''' </summary>
    Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim sp As New Address_Editor.SpawnParameters() With {
                                    .AddressID = _cfg.Fields.ProviderAddressID
                                }
            Dim sr = App.MainForm.OpenDialog(GetType(Address_Editor.Configuration), sp)

            With CType(sr.Fields, Address_Editor.Fields)
                If Not sr.Result = DialogResult.Cancel Then
                    _cfg.Fields.ProviderAddressID = .AddressID
                    ' Called directly so the full-address text box follows the new ID within this
                    ' handler.
                    _cfg.BusinessLogic.ProviderAddressID_TextChanged(sender, e)
                    ' IsDirty must be set before the permission refresh, because
                    ' Main_RefreshControlPermissions reads it to decide whether Save is shown.
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Key)
                End If
            End With
        End With

    End Sub
#End Region

#Region " General Events "

    ''' <summary>
    ''' Keyboard shortcuts: F7 and F8 move focus backward and forward, and F12 and F11 highlight
    ''' Save and Cancel. Alt+S and Alt+C invoke Save or Cancel with Nothing for sender and e.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try

            With _cfg

                If (e.KeyCode = Keys.F7) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf (e.KeyCode = Keys.F8) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf (e.KeyCode = Keys.F12) Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf (e.Alt And (e.KeyCode = Keys.S)) Then
                    ' The permission check stops the shortcut from saving while the Save button is
                    ' hidden or read-only, just as the button itself would.
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.MainSaveButton.Select()
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf (e.KeyCode = Keys.F11) Then
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf (e.Alt And (e.KeyCode = Keys.C)) Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.MainCancelButton.Select()
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With

        Catch sdex As ScreenDataException
            ' Screen data errors pass their message, parameter text and user-facing message; any
            ' other exception is passed on its own.
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Runs after either catch block, and on success, but only escalates when a catch block
            ' has set the abort flag.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Cascading Events "

    ''' <summary>
    ''' Looks up the full address text for the current address ID and clears the box when there is
    ''' no ID, so the box never shows an address for a cleared ID.
    ''' </summary>
    Public Sub ProviderAddressID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                If .ProviderAddressID.HasValue Then
                    .ProviderFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.ProviderAddressID, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
                Else
                    .ProviderFullAddressTextBox.Value = Nothing
                End If

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Loads two flags from the tax return. Each defaults to False when there is no return ID,
    ''' which leaves the related RefreshState rules inactive.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                If .TaxReturnID.HasValue Then
                    .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                Else
                    .InclSpouse_IsNo = False
                End If

                ' The same return record is fetched a second time, once for each flag.
                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    .TaxReturnStatusID_IsFinal = False
                End If

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Control - Data Editing Screen Events "

    ''' <summary>
    ''' Text edits only mark the record dirty and re-evaluate the buttons; they do not call
    ''' RefreshState, so field locks stay as they were.
    ''' </summary>
    Public Sub ProviderNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Key)

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub ProviderRefTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Key)

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Both branches clear the reference, so any change of provider type, including clearing it,
    ''' empties the reference text.
    ''' </summary>
    Public Sub ProviderTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If Not (.ProviderTypeIDComboBox.SelectedValue.HasValue) Then
                    _cfg.Fields.ProviderRefTextBox.Value = Nothing
                End If

                If .ProviderTypeIDComboBox.SelectedValue.HasValue Then
                    _cfg.Fields.ProviderRefTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Key)
                ' RefreshState runs after the type change because the not-US rule that locks the
                ' reference box reads the selected type row.
                _cfg.BusinessLogic.RefreshState()

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' A change here only affects dirtiness and buttons; this value feeds no State rule.
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Key)

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Refresh Screen & Control State(s) "

    ''' <summary>
    ''' Holds the IsDirty value seen on the last call to Main_RefreshControlPermissions.
    ''' </summary>
    Private _hasData As Boolean

    ''' <summary>
    ''' Sets the modal permission layer of the three main buttons. Save is enabled only when the
    ''' binder is dirty and Main_IsValid passes, and hidden otherwise. For example, a loaded record
    ''' with every field filled but nothing edited keeps Save hidden. Cancel is always enabled; its
    ''' caption resets when clean and becomes "&amp;Cancel" when dirty. Delete shows only when the
    ''' record already has an ID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim hasData As Boolean = _cfg.DataBinder.IsDirty
            Dim valid As Boolean = True

            If Not (Main_IsValid()) Then
                valid = False
            End If

            If Not (hasData = _hasData) Then
                _hasData = hasData
            End If

            If (hasData And valid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            If Not (hasData) Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            If .TaxDependentProviderID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End With

    End Sub

    ''' <summary>
    ''' Valid only when an address, a tax return, a provider type and a TSJ type are all present and
    ''' the name is not Nothing. Only a Nothing name fails this check.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            Return (Not (
               (Not .ProviderAddressID.HasValue) OrElse
               (Not .TaxReturnID.HasValue) OrElse
               (.ProviderNameTextBox.Value Is Nothing) OrElse
               (Not .ProviderTypeIDComboBox.SelectedValue.HasValue) OrElse
               (Not .TSJTypeIDComboBox.SelectedValue.HasValue)
            ))
        End With

    End Function

    ''' <summary>
    ''' Builds the State from six positional values whose order must match the State constructor:
    ''' new record, existing record, proforma data, the spouse flag, not-US and final return.
    ''' </summary>
    Protected Overloads Function GetState() As State

        With _cfg.Fields
            Return New State(
                (Not .TaxDependentProviderID.HasValue),
                .TaxDependentProviderID.HasValue,
                GeneralHelpers.ExactMatch(.HasProformaData, True),
                GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
                ((Not .ProviderTypeIDComboBox.SelectedValue.HasValue) OrElse GeneralHelpers.ExactMatch(.ProviderTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.ProviderType.Fields.ISNOTUS), True)),
                GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
            )
        End With

    End Function

    ''' <summary>
    ''' Takes a fresh snapshot, resets the state layer of seven controls, then applies rules that
    ''' only ever set ReadOnly or Hidden, so any matching condition locks a control and rule order
    ''' does not matter. For example, proforma data on a non-final return makes name, reference,
    ''' provider type and TSJ read-only and hides Edit Address, while Save and Delete stay
    ''' untouched.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()

                ' Resetting first keeps locks from a previous snapshot from lingering after their
                ' condition has cleared.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ProviderNameTextBox.ControlPermissions.ResetState()
                .ProviderRefTextBox.ControlPermissions.ResetState()
                .ProviderTypeIDComboBox.ControlPermissions.ResetState()
                .TSJTypeIDComboBox.ControlPermissions.ResetState()
                .Main_EditAddressButton.ControlPermissions.ResetState()

                ' Start applying actual State rules

                '  ProviderNameTextBox rules
                If _currentState.HasProformaData Then
                    .ProviderNameTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .ProviderNameTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                '  ProviderRefTextBox rules
                If _currentState.HasProformaData Then
                    .ProviderRefTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                ' A non-US provider type, or none at all, makes the reference box read-only.
                If _currentState.ProviderTypeID_IsNotUS Then
                    .ProviderRefTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .ProviderRefTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                '  ProviderTypeIDComboBox rules
                If _currentState.HasProformaData Then
                    .ProviderTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .ProviderTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                '  TSJTypeIDComboBox rules
                If _currentState.HasProformaData Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                ' The spouse flag loaded from the tax return locks the TSJ type.
                If _currentState.InclSpouse_IsNo Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                '  MainSaveButton rules
                If _currentState.TaxReturnStatusID_IsFinal Then
                    ' A final return also locks Save and Delete, on top of the modal layer set in
                    ' Main_RefreshControlPermissions.
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                '  MainEditAddressButton rules
                If _currentState.HasProformaData Then
                    .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' Apply control permissions

                .ProviderNameTextBox.ControlPermissions.ApplyPermissionType()

                .ProviderRefTextBox.ControlPermissions.ApplyPermissionType()

                .ProviderTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Button Events "

    ''' <summary>
    ''' Proceeds only when Save is enabled and Main_PreSave returns True; AndAlso skips PreSave
    ''' entirely when Save is disabled. After a successful save the dialog closes with OK if
    ''' IsCloseOnSave is set. Otherwise, unless IsResetOnSave is set, the screen reinitialises on
    ''' the same record. For example, a new record saved this way reloads with its new ID, and
    ''' Delete then appears.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim successful As Boolean = True

        With _cfg.Fields

            If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave()) Then Exit Sub
            Dim saved As Boolean = _cfg.DataBinder.Main_Save()

            If (saved And successful) Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    ' Copies the ID now held in the fields into the spawn parameters so the
                    ' refresh reloads this record.
                    _cfg.SpawnParameters.TaxDependentProviderID = .TaxDependentProviderID
                    _cfg.Refresh()
                End If
            End If

            ' Reset-on-save reinitialises without setting the ID. If close-on-save is also set,
            ' both the OK result and this refresh happen.
            If (saved And successful AndAlso _cfg.IsResetOnSave) Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Closes with Cancel straight away; nothing here checks for unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            ' Delete runs only after the user answers Yes, and the dialog returns OK only if
            ' Delete reports success; otherwise the dialog stays open.
            If Not (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes AndAlso _cfg.DataBinder.Delete()) Then Exit Sub
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End With

    End Sub

#End Region

End Class
End Namespace
