' Drives an editor screen for a client price record, reacting to key presses, field changes,
' validation and the Save, Cancel and Delete buttons, all through the shared configuration object
' held in _cfg. Each field handler marks the data binder dirty and recomputes button permissions,
' and several then hand off to a custom method whose result either raises a ScreenDataException or
' shows a message. Permissions are layered: Main_RefreshControlPermissions sets the modal layer
' from dirtiness and required fields, while RefreshState sets the state layer from whether a
' record exists and whether the project type spans several years. Every handler wrapped in Try
' turns a failure into SetAbortAndClose and then calls MainForm.ScreenCriticalError once the abort
' flag is set.
Option Explicit On
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens

Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers


Namespace ClientPrice.Editor
Public Class BusinessLogic
#Region " Properties "


#Region "Control Permissions State Management"

    ''' <summary>
    ''' Shared screen configuration giving access to Fields, DataBinder, CustomMethods, the dialog
    ''' form and spawn parameters; every method here reads and writes the screen only through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Last State computed by RefreshState; it stays unset until RefreshState has run at least
    ''' once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    Private _currentState As State

#End Region

#End Region


#Region " Constructors "

    ''' <summary>
    ''' Keeps the configuration only; no fields or permissions are touched until an event handler or
    ''' RefreshState runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region


#Region " Form and Control Events "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward from the active control, while F12 and F11 only
    ''' highlight Save or Cancel. Alt+S and Alt+C actually invoke the click handlers, but only when
    ''' that button's current permission is Enabled. Because the Finally block tests IsAbortAndClose
    ''' rather than whether this call failed, the critical-error screen appears whenever the flag is
    ''' set, whatever set it.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    ' The second argument picks direction: False for F7 (previous), True for F8
                    ' (next).
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Select is called before invoking the handler, so focus leaves the current
                    ' control as it would on a real button click.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select
                        ' Null sender and args are passed; MainSaveButton_Click does not read
                        ' either, and it rechecks the Enabled permission itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As Structures.ScreenDataException
            ' ScreenDataException carries its own parameter and user-facing text, which are passed
            ' on; any other exception is reported with the exception alone.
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
    ''' Opens the client selector as a modal dialog and copies the chosen client ID and name into
    ''' the fields. The selector's Main_IsActive flag is True only when no ClientPriceID exists yet,
    ''' that is, for a new record.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim sr As ScreenResult = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters() With {.Main_IsActive = Not _cfg.Fields.ClientPriceID.HasValue, .ClientID = Nothing})
            ' Any result other than Cancel is taken as a selection; the returned Fields object is
            ' cast to the selector's Fields type to read ClientID and ClientName.
            If sr.Result <> DialogResult.Cancel Then
                ' Always perform assignments - we want any dependencies to refresh!
                Dim prevValue As Nullable(Of Integer) = .ClientID
                ' WFSV.IsSuppressEvents is raised around both assignments and lowered before the
                ' explicit call below, so the dependent refresh runs from that call alone.
                WFSV.IsSuppressEvents = True
                .ClientID = CType(sr.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDSelector.Value = CType(sr.Fields, Screens.Client.Selector.Fields).ClientName
                WFSV.IsSuppressEvents = False
                ' With nullable integers, <> yields Nothing when either side is Nothing, and If
                ' treats that as False, so the two extra clauses catch the null transitions.
                ' Example: previous Nothing and new 5 passes through the second clause; previous 5
                ' and new 5 passes no clause and the engagement letter list is left alone.
                If prevValue <> .ClientID OrElse (prevValue Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (prevValue IsNot Nothing AndAlso .ClientID Is Nothing) Then
                    _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the engagement letter list for the current client and sets the combo's dependency
    ''' permission from whether a client is chosen. The selection is cleared first in every case,
    ''' because a letter chosen for the previous client must not survive a change of client.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                .EngagementLetterIDComboBox.SelectedValue = Nothing
                If .ClientID IsNot Nothing Then
                    .EngagementLetterIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' The loaded list is stored in the SCREENDATA cache item before use; an
                    ' unsuccessful load throws a ScreenDataException built from that item, which
                    ' aborts the screen through the Catch below.
                    SCREENDATA.EngagementLetterIDComboBox_CACHEITEM = RENNONOR.DataLayer.EngagementLetter_SimpleList.Get(.ClientID)
                    If Not SCREENDATA.EngagementLetterIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.EngagementLetterIDComboBox_CACHEITEM, False, False)
                    WFSV.IsSuppressEvents = True
                    ' The combo binds the ENGAGEMENTLETTERID column as its value and
                    ' ENGAGEMENTLETTERNAME as its display text.
                    .EngagementLetterIDComboBox.Initialize(SCREENDATA.EngagementLetterIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.EngagementLetter_SimpleList.Fields.ENGAGEMENTLETTERID, TELRAREL.Common.DAL.Silos.EngagementLetter_SimpleList.Fields.ENGAGEMENTLETTERNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no client the combo is disabled at the dependency layer, and its
                    ' selection has already been cleared above.
                    .EngagementLetterIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' Dirty is set before refreshing permissions because
                ' Main_RefreshControlPermissions reads IsDirty to decide whether Save is offered.
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Any keystroke in the price box marks the form dirty and recomputes Save and Cancel; price
    ''' calculations run later, in ClientPriceTextBox_Validated.
    ''' </summary>
    Public Sub ClientPriceTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Like the price box, a quantity edit only updates dirtiness and permissions; the full-price
    ''' recalculation waits for FormQtyTextBox_Validated.
    ''' </summary>
    Public Sub FormQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' After the permission refresh, the matching custom method runs; a result flagged
    ''' IsScreenDataException is rethrown and aborts the screen, otherwise any user message is shown
    ''' with an OK box.
    ''' </summary>
    Public Sub ProjectComplexityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

                _cfg.CustomMethodResult = _cfg.CustomMethods.ProjectComplexityIDComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Clears the Tax Year To selection on every project type change, with or without a selected
    ''' type, then recomputes permissions and state before running CalcAll. RefreshState must run
    ''' here because the project type's multi-year flag decides whether Tax Year To is disabled.
    ''' </summary>
    Public Sub ProjectTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' ALWAYS
                If .ProjectTypeIDComboBox.SelectedValue Is Nothing Then .TaxYearToComboBox.SelectedValue = Nothing

                ' ALWAYS
                If .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then .TaxYearToComboBox.SelectedValue = Nothing

                ' ALWAYS ONE MUST APPLY
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

                RefreshState()

                _cfg.CustomMethodResult = _cfg.CustomMethods.CalcAll(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Same sequence as the other combo handlers: mark dirty, refresh permissions, then run this
    ''' field's custom method and act on its result.
    ''' </summary>
    Public Sub TaxYearFromComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

                _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearFromComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Tax Year To is not among the fields Main_IsValid requires, so changing it affects Save only
    ''' through dirtiness.
    ''' </summary>
    Public Sub TaxYearToComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

                _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearToComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Copies the chosen engagement letter's calendar year and currency into the fields, or clears
    ''' both when nothing is selected. Currency must be set before the permission refresh, because
    ''' Main_IsValid requires a CurrencyID.
    ''' </summary>
    Public Sub EngagementLetterIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then
                    ' The engagement letter is fetched by ID and its CALENDARYEAR value read as a
                    ' nullable integer; the same record is fetched again below for CURRENCYID.
                    .CalendarYear = RENNONOR.DataLayer.EngagementLetter.Get(.EngagementLetterIDComboBox.SelectedValue).GetSingleValue(Of Nullable(Of Integer))(DAL.Silos.EngagementLetter.Fields.CALENDARYEAR, True)
                Else
                    .CalendarYear = Nothing
                End If


                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then
                    .CurrencyID = RENNONOR.DataLayer.EngagementLetter.Get(.EngagementLetterIDComboBox.SelectedValue).GetSingleValue(Of Nullable(Of Integer))(DAL.Silos.EngagementLetter.Fields.CURRENCYID, True)
                Else
                    .CurrencyID = Nothing
                End If

                ' Called directly rather than through an event, so the currency code display
                ' follows the new CurrencyID before CalcAll runs.
                CurrencyID_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(Nothing, Nothing)

                _cfg.CustomMethodResult = _cfg.CustomMethods.CalcAll(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Shows the currency code for the current CurrencyID by fetching the currency record and
    ''' reading its CURRENCYCODE; a null ID blanks the code box instead of querying.
    ''' </summary>
    Public Sub CurrencyID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Display the code of the currency
                If .CurrencyID IsNot Nothing Then
                    .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyID, False, False, Nothing).GetSingleValue(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE, True)
                Else
                    .CurrencyCodeTextBox.Value = Nothing
                End If
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Runs the price custom method only when the text differs from the remembered previous text.
    ''' ResetPrevText then records the current text, so leaving the box again without editing does
    ''' nothing. If the custom method raises a ScreenDataException, the reset is skipped.
    ''' </summary>
    Public Sub ClientPriceTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .ClientPriceTextBox.HasTextChanged() Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ClientPriceTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                    .ClientPriceTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Structures.ScreenDataException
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
    ''' Uses the same changed-text guard as the price box, but recalculates through CalcFullPrice.
    ''' </summary>
    Public Sub FormQtyTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .FormQtyTextBox.HasTextChanged() Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcFullPrice(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                    .FormQtyTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Structures.ScreenDataException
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


#Region " Form Processing Methods "

#Region " Refresh Control Permissions Methods "

    ''' <summary>
    ''' Holds the dirty flag seen on the previous refresh; it is updated only when the current value
    ''' differs.
    ''' </summary>
    Private _prevIsDirty As Boolean

    ' This method will change the enabled/disabled state of controls based on the form's fields and the state of the Data Binder.
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        ' Both parameters are ignored, so callers pass Nothing. Save is enabled only when the form
        ' is both dirty and valid: a dirty form with a missing required field shows Save as
        ' HiddenDisabled. Cancel is always enabled, and its caption changes from the default to
        ' "&Cancel" only while there are unsaved changes.
        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty()
            Dim isValid As Boolean = True
            If Not Main_IsValid() Then isValid = False

            If isDirty <> _prevIsDirty Then
                _prevIsDirty = isDirty
            End If

            ' Main Screen Control Permissions
            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
            End If
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            ' Delete is offered only for a record that already has a ClientPriceID; a new, unsaved
            ' record cannot be deleted.
            If .ClientPriceID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
            End If

        End With
    End Sub

    ' This method contains simple field checks (only).
    ' This method should return false if you need to have more edit (UI Control) fields completed.
    Public Function Main_IsValid() As Boolean
        ' Returns False at the first missing required value, checked in the order below; for
        ' example, a chosen client with an empty price box fails at the price check without
        ' looking at later fields. Tax Year To and Calendar Year are not required.
        Dim value As Boolean
        With _cfg.Fields
            If .ClientID Is Nothing Then
                value = False
            ElseIf .ClientPriceTextBox.Value Is Nothing Then
                value = False
            ElseIf .FormQtyTextBox.Value Is Nothing Then
                value = False
            ElseIf .ProjectComplexityIDComboBox.SelectedValue Is Nothing Then
                value = False
            ElseIf .ProjectTypeIDComboBox.SelectedValue Is Nothing Then
                value = False
            ElseIf .TaxYearFromComboBox.SelectedValue Is Nothing Then
                value = False
            ElseIf .EngagementLetterIDComboBox.SelectedValue Is Nothing Then
                value = False
            ElseIf .CurrencyID Is Nothing Then
                value = False
            Else
                value = True
            End If
        End With
        Return value
    End Function

    ''' <summary>
    ''' Builds State from three flags: no ClientPriceID, a ClientPriceID present, and a project type
    ''' that is absent or whose ISMULTIYEAR column exactly matches False. The first two are always
    ''' opposites. For a selected multi-year type the third flag is False, so Tax Year To keeps its
    ''' reset permission.
    ''' </summary>
    Protected Function GetState() As State
        Dim state As State
        With _cfg.Fields
            state = New State((.ClientPriceID Is Nothing), (.ClientPriceID IsNot Nothing), (.ProjectTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.ProjectTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.ProjectType_SimpleList.Fields.ISMULTIYEAR), False)))
        End With
        Return state
    End Function

    ''' <summary>
    ''' Recomputes the state layer of control permissions in three ordered passes: reset, stateful
    ''' changes, apply. Resetting first matters because the changes below only ever disable
    ''' controls, so without it a control disabled by an earlier state would stay disabled.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' RESET STATE
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ClientIDSelector.ControlPermissions.ResetState()
                .ClientIDSelector_Button.ControlPermissions.ResetState()
                .ProjectTypeIDComboBox.ControlPermissions.ResetState()
                .TaxYearToComboBox.ControlPermissions.ResetState()
                .EngagementLetterIDComboBox.ControlPermissions.ResetState()

                ' MAKE STATEFUL MODIFICATIONS
                ' State - Edit
                If _currentState.Edit Then .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.Disabled
                ' In Edit state the client, engagement letter and project type are locked, so
                ' these key fields of an existing record cannot be changed from this screen.
                If _currentState.Edit Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.Edit Then .EngagementLetterIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.Edit Then .ProjectTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                ' State - Property ProjectType_IsNotMultiYear
                If _currentState.ProjectTypeID_IsNotMultiYear Then .TaxYearToComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled


                ' APPLY FINAL PERMISSIONS
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                ' Save and Delete are reset and reapplied here although no state rule changes
                ' them, so their modal permissions from Main_RefreshControlPermissions take effect
                ' together with the fresh state layer.
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .ProjectTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TaxYearToComboBox.ControlPermissions.ApplyPermissionType()
                .EngagementLetterIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Structures.ScreenDataException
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


#Region "Main Save Data"

    ''' <summary>
    ''' Saves only when Save is currently Enabled and the binder's Main_PreSave passes. After a
    ''' successful save, IsCloseOnSave ends the dialog with OK. Otherwise, without IsResetOnSave,
    ''' the screen is reloaded for the ClientPriceID the fields hold after the save. With
    ''' IsResetOnSave the screen is reloaded without changing the spawn parameters.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim closeFormAfterSave As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
                Dim saved As Boolean = _cfg.DataBinder.Main_Save()
                If saved And closeFormAfterSave = True Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            ' Clearing IsInitialised before Refresh forces a full reload, and the
                            ' spawn parameters are pointed at the saved record first, so the
                            ' reload opens it as an existing record in Edit state.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.ClientPriceID = .ClientPriceID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' This block runs independently of the one above; when IsCloseOnSave and
                ' IsResetOnSave are both True, the dialog result is set to OK and a refresh also
                ' runs.
                If saved And closeFormAfterSave = True AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

#End Region


#Region " Cancel-Form Method "

    ''' <summary>
    ''' Closes the dialog with a Cancel result whether or not there are unsaved changes; no
    ''' confirmation is asked.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region


#Region " Delete Data Method "

    ''' <summary>
    ''' Asks for confirmation and deletes through the data binder only on Yes. The dialog result
    ''' becomes OK only when Delete returns True; on No or a failed delete the screen stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim dr As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
            If dr = DialogResult.Yes Then
                If _cfg.DataBinder.Delete() Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With
    End Sub

#End Region

#End Region


End Class
End Namespace
