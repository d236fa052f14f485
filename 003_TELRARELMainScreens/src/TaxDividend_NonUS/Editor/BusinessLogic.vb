' Drives an editor dialog: it handles keyboard shortcuts, tracks edits, checks required input,
' sets which controls are usable, and carries out save, cancel and delete. Every handler reaches
' the controls, data binder and dialog through the shared Configuration held in _cfg. Value-change
' handlers mark the data binder dirty and then call Main_RefreshControlPermissions, which asks
' Main_IsValid whether Save may be offered. RefreshState works separately: it snapshots record and
' tax-return flags through GetState and disables controls from them. Handlers with a Try block
' report failures through SetAbortAndClose, and their Finally shows a critical error whenever the
' abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxDividend_NonUS.Editor
Public Class BusinessLogic

#Region "--- Base Logic ---"

    ''' <summary>
    ''' Shared screen configuration passed in by the constructor and never replaced; it is the only
    ''' state the handlers share apart from the cached State.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub


    ''' <summary>
    ''' F7 and F8 both move focus from the active control and differ only in the boolean passed. F12
    ''' and F11 only highlight a button. Alt+S and Alt+C act only while that button's current
    ''' permission is Enabled, and they call the click handler directly with Nothing arguments,
    ''' which works because neither click handler reads sender or e.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            If (e.KeyCode = Keys.F7) Then
                Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
            ElseIf (e.KeyCode = Keys.F8) Then
                Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
            ElseIf (e.KeyCode = Keys.F12) Then
                Me._cfg.Fields.MainSaveButton.Highlight()
            ElseIf ((e.Alt And (e.KeyCode = Keys.S)) AndAlso (Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled)) Then
                Me._cfg.Fields.MainSaveButton.Select()
                Me._cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            ElseIf (e.KeyCode = Keys.F11) Then
                Me._cfg.Fields.MainCancelButton.Highlight()
            ElseIf ((e.Alt And (e.KeyCode = Keys.C)) AndAlso (Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled)) Then
                Me._cfg.Fields.MainCancelButton.Select()
                Me._cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message on; any other
            ' exception uses the single-argument overload. Either way the Finally below sees the
            ' abort flag and escalates.
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub

#End Region

#Region "--- TaxReturnID TextChanged ---"

    ''' <summary>
    ''' Loads three values from the tax return whenever the ID text changes, with one separate Get
    ''' call for each value on the same ID. With no ID the two flags fall back to False and
    ''' VersionNo to Nothing, so GetState gets no stale values from an earlier return. This handler
    ''' does not call RefreshState, so the controls' disabled states change only when RefreshState
    ''' next runs.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim fields As Fields = Me._cfg.Fields


            If fields.TaxReturnID.HasValue Then
                fields.InclSpouse_IsNo = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(fields.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
            Else
                fields.InclSpouse_IsNo = False
            End If
            If fields.TaxReturnID.HasValue Then
                fields.TaxReturnStatusID_IsFinal = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(fields.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            Else
                fields.TaxReturnStatusID_IsFinal = False
            End If
            If fields.TaxReturnID.HasValue Then
                fields.VersionNo = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(fields.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
            Else
                fields.VersionNo = Nothing
            End If

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub

#End Region

#Region "--- ComboBox SelectedValueChanged ---"

    ''' <summary>
    ''' Changing any of the three combo boxes marks the binder dirty before the permission refresh,
    ''' so Save can become enabled as soon as the required fields are filled.
    ''' </summary>
    Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.[CValue])

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub


    Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.[CValue])

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub


    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.[CValue])

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub

#End Region

#Region "--- Editor Methods ---"

    ''' <summary>
    ''' The three text-box handlers follow the combo-box pattern. Tax amount is not checked by
    ''' Main_IsValid, so clearing it alone does not hide Save.
    ''' </summary>
    Public Sub DividendAmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.[CValue])
        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub


    Public Sub PayerNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.[CValue])
        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub


    Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim Fields As Fields = Me._cfg.Fields

            Me._cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.[CValue])
        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub


#End Region

#Region "--- Display Logic ---"

    ''' <summary>
    ''' Sets only the modal permission layer for Save, Cancel and Delete, which is separate from the
    ''' state layer that RefreshState sets. This method has no Try block, so any exception goes to
    ''' the catch of the handler that called it.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)

        Dim fields As Fields = Me._cfg.Fields
        Dim dataIsChanged As Boolean = Me._cfg.DataBinder.IsDirty
        Static lastDataIsChanged As Boolean

        Dim _isValid As Boolean = True
        If Not Me.Main_IsValid() Then _isValid = False

        If dataIsChanged <> lastDataIsChanged Then
            lastDataIsChanged = dataIsChanged
        End If

        ' Save is offered only when there are unsaved edits and every required field is present.
        ' For example, if the binder is dirty but the payer name is empty, Main_IsValid returns
        ' False and Save is hidden and disabled.
        If (dataIsChanged AndAlso _isValid) Then
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HideDisable
        End If

        ' Cancel is always enabled. Its caption changes to "&Cancel" only while edits are pending
        ' and is otherwise reset to its default.
        If Not dataIsChanged Then
            fields.MainCancelButton.ResetCaption()
        Else
            fields.MainCancelButton.Caption = "&Cancel"
        End If
        fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        ' Delete applies only to a record that already has a TaxDividendID; a new, unsaved record
        ' keeps it hidden and disabled.
        If (fields.TaxDividendID.HasValue) Then
            fields.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            fields.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.HideDisable
        End If


    End Sub


#End Region

#Region "--- IsValid ---"

    ''' <summary>
    ''' Checks the required fields in a fixed order and stops at the first missing one. These are
    ''' the tax return ID, country, currency, dividend amount, payer name and TSJ type. Tax amount
    ''' is optional. The result is True only when all six are present.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        Dim returnValue As Boolean
        Dim fields As Fields = Me._cfg.Fields

        If Not fields.TaxReturnID.HasValue Then
            returnValue = False
        ElseIf Not fields.CountryIDComboBox.SelectedValue.HasValue Then
            returnValue = False
        ElseIf Not fields.CurrencyIDComboBox.SelectedValue.HasValue Then
            returnValue = False
        ElseIf (fields.DividendAmtTextBox.Value Is Nothing) Then
            returnValue = False
        ElseIf (fields.PayerNameTextBox.Value Is Nothing) Then
            returnValue = False
        ElseIf Not fields.TSJTypeIDComboBox.SelectedValue.HasValue Then
            returnValue = False
        Else
            returnValue = True
        End If

        Return returnValue
    End Function

#End Region

#Region " --- RefreshState --- "

    ''' <summary>
    ''' Arguments are positional, so their order decides which flag ends up in which State property.
    ''' The first two are opposites derived from whether TaxDividendID has a value. The rest come
    ''' from the flags filled in by TaxReturnID_TextChanged plus HasProformaData.
    ''' </summary>
    Protected Function [GetState]() As State
        Dim fields As Fields = Me._cfg.Fields

        Dim currentState = New State( _
            Not fields.TaxDividendID.HasValue, _
            fields.TaxDividendID.HasValue, _
            GeneralHelpers.ExactMatch(fields.HasProformaData, True), _
            GeneralHelpers.ExactMatch(fields.InclSpouse_IsNo, True), _
            GeneralHelpers.ExactMatch(fields.TaxReturnStatusID_IsFinal, True), _
            GeneralHelpers.ExactMatch(fields.VersionNo, 1) _
        )

        Return currentState
    End Function


    ''' <summary>
    ''' Holds the State computed by the most recent RefreshState; CurrentState exposes it read-only
    ''' within the assembly.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return Me._currentState
        End Get
    End Property


    ''' <summary>
    ''' Runs in three phases. First it resets all eight controls, then it marks some as Disabled,
    ''' then it applies the result. Resetting first matters: without it, a control disabled by an
    ''' earlier state would stay disabled after its flag cleared. The rules only ever disable, and
    ''' any one matching condition is enough. Cancel is never touched here.
    ''' </summary>
    Public Sub RefreshState()
        Try
            Dim fields As Fields = Me._cfg.Fields
            Me._currentState = Me.GetState()

            fields.MainSaveButton.ControlPermissions.ResetState()
            fields.MainDeleteButton.ControlPermissions.ResetState()
            fields.CountryIDComboBox.ControlPermissions.ResetState()
            fields.CurrencyIDComboBox.ControlPermissions.ResetState()
            fields.DividendAmtTextBox.ControlPermissions.ResetState()
            fields.PayerNameTextBox.ControlPermissions.ResetState()
            fields.TaxAmtTextBox.ControlPermissions.ResetState()
            fields.TSJTypeIDComboBox.ControlPermissions.ResetState()

            ' With only proforma data present, country, payer name and TSJ type are locked, while
            ' currency and both amounts stay editable.
            If (Me._currentState.HasProformaData) Then
                fields.CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            ' A final tax return locks all six input controls plus Save and Delete, whatever the
            ' other flags are.
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.DividendAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.HasProformaData) Then
                fields.PayerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.PayerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.TaxAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.HasProformaData) Then
                fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            ' TSJ type has the most locking conditions. It is disabled by proforma data, by
            ' InclSpouse_IsNo, by a final return or by VersionNoEquals1.
            If (Me._currentState.InclSpouse_IsNo) Then
                fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.VersionNoEquals1) Then
                fields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If
            If (Me._currentState.TaxReturnStatusID_IsFinal) Then
                fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                fields.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            fields.CountryIDComboBox.ControlPermissions.ApplyPermissionType()
            fields.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
            fields.DividendAmtTextBox.ControlPermissions.ApplyPermissionType()
            fields.PayerNameTextBox.ControlPermissions.ApplyPermissionType()
            fields.TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
            fields.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
            fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)
        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If
        End Try
    End Sub

#End Region

#Region "--- Button Click ---"


    ''' <summary>
    ''' Works the same whether it is called from the button or from Alt+S. AndAlso keeps
    ''' Main_PreSave from running when Save is not Enabled. A False from PreSave or from Main_Save
    ''' leaves the dialog open with nothing refreshed.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim shouldClose As Boolean = True

        Dim fields As Fields = Me._cfg.Fields
        If (fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) AndAlso Me._cfg.DataBinder.Main_PreSave() Then
            Dim saveResult As Boolean = Me._cfg.DataBinder.Main_Save()
            If saveResult And shouldClose Then
                ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save is set,
                ' the screen is marked uninitialised and refreshed with the record's current
                ' TaxDividendID copied into the spawn parameters.
                If Me._cfg.IsCloseOnSave Then
                    Me._cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not Me._cfg.IsResetOnSave Then
                        Me._cfg.IsInitialised = False
                        Me._cfg.SpawnParameters.TaxDividendID = fields.TaxDividendID
                        Me._cfg.Refresh()
                    End If
                End If
            End If

            ' Reset-on-save refreshes without copying the ID. It is checked separately from the
            ' block above, so when both close-on-save and reset-on-save are set, the OK result and
            ' this refresh both happen.
            If (saveResult And shouldClose) AndAlso Me._cfg.IsResetOnSave Then
                Me._cfg.IsInitialised = False
                Me._cfg.Refresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Closes with Cancel right away, even if edits are pending; nothing asks for confirmation or
    ''' checks the dirty flag.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim fields As Fields = Me._cfg.Fields
        Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
        Me._cfg.DialogForm.Close()
    End Sub


    ''' <summary>
    ''' Asks for Yes/No confirmation and deletes only on Yes. It does not check Delete's permission
    ''' itself. The dialog closes with OK only when Delete returns True, so a failed delete leaves
    ''' it open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        Dim fields As Fields = Me._cfg.Fields
        Dim msg As String = "Are you sure you want to delete this record and all associated data?"
        Dim yesClicked As DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg, False)
        If yesClicked = DialogResult.Yes Then
            Dim saveResult As Boolean = Me._cfg.DataBinder.Delete()
            If saveResult Then
                Me._cfg.DialogForm.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
