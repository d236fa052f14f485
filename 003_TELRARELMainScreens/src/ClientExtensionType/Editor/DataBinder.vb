' Binds the client extension type editor's fields to the data layer: it loads the record named by
' ClientExtensionTypeID into the shared SCREENDATA cache, fills each control from that record or,
' for a new entry, from spawn parameters and lookups, and then saves or deletes the record.
' RefreshControls drives loading. It suppresses control events, clears the fields on the first
' run, calls LoadScreenData, then sets the controls in a fixed order because later values depend
' on earlier ones. SetControlInitialValues stores the extension date for the concurrency check,
' Main_PreSave reports collected errors, and Main_Save and Delete show any failure and log those
' that are not validation failures.
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.ClientExtensionType.Editor
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings
Imports silosClientExtensionType = TELRAREL.Common.DAL.Silos.ClientExtensionType
Imports silosExtensionStatus = TELRAREL.Common.DAL.Silos.ExtensionStatus
Imports silosProjectType_SimpleList = TELRAREL.Common.DAL.Silos.ProjectType_SimpleList
Imports silosClient = TELRAREL.Common.DAL.Silos.Client
Imports silosExtensionType = TELRAREL.Common.DAL.Silos.ExtensionType
Imports silosTaxAuthority = TELRAREL.Common.DAL.Silos.TaxAuthority
Namespace ClientExtensionType.Editor

    'DataBinder
    Public Class DataBinder
#Region "Class-wide Variables"

        ''' <summary>
        ''' Shared screen configuration, set once in the constructor. It supplies the field
        ''' controls, spawn parameters, the IsInitialised and IsAbortAndClose flags, the custom
        ''' methods and the row-version flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region


        ''' <summary>
        ''' Cleared at construction, at the end of every RefreshControls that runs to completion,
        ''' and after a successful save. No code in this class sets it to True.
        ''' </summary>
        Public Property IsDirty() As Boolean = False

#Region "Constructor"

        Public Sub New(configuration As Configuration)

            _cfg = configuration
            Me.IsDirty = False

        End Sub

#End Region

#Region "Screen Data Gatherer"

        ''' <summary>
        ''' With an ID, the fetch must succeed and return exactly one row. A failed fetch throws
        ''' with the first flag False, and a wrong row count throws with it True. Without an ID the
        ''' cache item is cleared, so no earlier record is read for a new entry.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ClientExtensionTypeID.HasValue Then

                    Dim item As CacheItem = RENNONOR.DataLayer.ClientExtensionType.Get(.ClientExtensionTypeID)
                    If Not item.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(item, False, False)
                    If Not item.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(item, True, False)
                    SCREENDATA.CacheItem = item

                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

#End Region


#Region "Control Refreshers"

        Public Sub RefreshControls()

            With _cfg.Fields

                'Suppress control events while we set the values
                WFSV.IsSuppressEvents = True

                'Set initial field values
                If Not _cfg.IsInitialised Then

                    ' On the first run every field is cleared, and only then is the record ID
                    ' taken from the spawn parameters. A Nothing ID from the spawn parameters
                    ' means the screen edits a new record.
                    .ClientExtensionTypeID = Nothing
                    .ClientID = Nothing
                    .FilterProjectTypeID = Nothing
                    .ExtensionDateDatePicker.Value = Nothing
                    .ExtensionStatusIDComboBox.SelectedValue = Nothing
                    .TaxYearTextBox.Value = Nothing
                    .IsFiled = False
                    .TaxAuthorityID = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .ExtensionTypeIDComboBox.SelectedValue = Nothing
                    .TaxAuthorityNameTextBox.Value = Nothing

                    .ClientExtensionTypeID = _cfg.SpawnParameters.ClientExtensionTypeID

                End If

                'Load screen data
                LoadScreenData()

                'Check if we should abort and close out Screen Data Loading
                If _cfg.IsAbortAndClose Then
                    ' Events are re-enabled before the early exit so that the controls are not
                    ' left with events suppressed.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'Set control values from screen data
                If .ClientExtensionTypeID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(silosClientExtensionType.Fields.CLIENTID, True)
                ' A new record takes its client and project-type filter from the spawn parameters
                ' only on the first run. Later refreshes keep whatever the fields already hold.
                If Not .ClientExtensionTypeID.HasValue AndAlso Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
                If Not .ClientExtensionTypeID.HasValue AndAlso Not _cfg.IsInitialised Then .FilterProjectTypeID = _cfg.SpawnParameters.FilterProjectTypeID
                If .ClientExtensionTypeID.HasValue Then .ExtensionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(silosClientExtensionType.Fields.EXTENSIONDATE, True)

                ' The status list is fetched with no filter on every refresh, for both new and
                ' existing records.
                SCREENDATA.ExtensionStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExtensionStatus.Get(Nothing)
                If Not SCREENDATA.ExtensionStatusIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExtensionStatusIDComboBox_CACHEITEM, False, False)

                .ExtensionStatusIDComboBox.Initialize(SCREENDATA.ExtensionStatusIDComboBox_CACHEITEM.Data, silosExtensionStatus.Fields.EXTENSIONSTATUSID, silosExtensionStatus.Fields.EXTENSIONSTATUSNAME)

                If .ClientExtensionTypeID.HasValue Then .ExtensionStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(silosClientExtensionType.Fields.EXTENSIONSTATUSID, True)
                ' An existing record takes its status from the cache. A new record preselects
                ' status value 1 on the first run, and the IsFiled lookup below reads that
                ' selection.
                If Not .ClientExtensionTypeID.HasValue AndAlso Not _cfg.IsInitialised Then .ExtensionStatusIDComboBox.SelectedValue = 1

                If .ClientExtensionTypeID.HasValue Then .TaxYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(silosClientExtensionType.Fields.TAXYEAR, True)
                If Not .ClientExtensionTypeID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxYearTextBox.Value = _cfg.SpawnParameters.TaxYear

                If .ClientExtensionTypeID.HasValue Then .IsFiled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(silosClientExtensionType.Fields.ISFILED, True)
                ' For a new record, IsFiled is read from the selected status's own row through a
                ' second status fetch. With no status selected, IsFiled keeps its current value,
                ' which is False after the first-run reset.
                If Not .ClientExtensionTypeID.HasValue AndAlso .ExtensionStatusIDComboBox.SelectedValue.HasValue Then .IsFiled = RENNONOR.DataLayer.ExtensionStatus.Get(.ExtensionStatusIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(silosExtensionStatus.Fields.ISFILED, True)

                ' The caption follows IsFiled on each refresh: it has an asterisk when IsFiled is
                ' True and none otherwise.
                If .IsFiled = True Then
                    .ExtensionDateDatePicker_Label.Caption = "Extension Date: *"
                Else
                    .ExtensionDateDatePicker_Label.Caption = "Extension Date: "
                End If

                If .ClientExtensionTypeID.HasValue Then .TaxAuthorityID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(silosClientExtensionType.Fields.TAXAUTHORITYID, True)
                ' A new record gets its tax authority from the row of the filter project type.
                ' With no filter project type, TaxAuthorityID stays as it is, which is Nothing on
                ' the first run.
                If Not .ClientExtensionTypeID.HasValue AndAlso .FilterProjectTypeID.HasValue Then .TaxAuthorityID = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, .FilterProjectTypeID, Nothing, False).GetSingleValue(Of Integer?)(silosProjectType_SimpleList.Fields.TAXAUTHORITYID, True)

                If .ClientExtensionTypeID.HasValue Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(silosClientExtensionType.Fields.CLIENTNAME, True)
                If Not .ClientExtensionTypeID.HasValue AndAlso .ClientID.HasValue Then .ClientNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID, Nothing).GetSingleValue(Of String)(silosClient.Fields.CLIENTNAME, True)
                ' The extension type list depends on the tax authority resolved above, so that
                ' step must run first. Without a tax authority the combo is made read-only and is
                ' not reinitialised.
                If .TaxAuthorityID.HasValue Then

                    .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' The second argument is True only for new records, and the filter project
                    ' type narrows the list.
                    SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityID, Not .ClientExtensionTypeID.HasValue, .FilterProjectTypeID)
                    If Not SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM, False, False)

                    .ExtensionTypeIDComboBox.Initialize(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Data, silosExtensionType.Fields.EXTENSIONTYPEID, silosExtensionType.Fields.EXTENSIONTYPENAME)

                Else

                    .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                End If

                ' An existing record selects its stored extension type. For a new record that
                ' already has a selection, the SelectedValueChanged custom method is called
                ' directly, because events are still suppressed, and any message it returns is
                ' shown.
                If .ClientExtensionTypeID.HasValue Then

                    .ExtensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(silosClientExtensionType.Fields.EXTENSIONTYPEID, True)

                Else

                    If .ExtensionTypeIDComboBox.SelectedValue.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.ExtensionTypeIDComboBox_SelectedValueChanged(.ExtensionTypeIDComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If

                End If

                If .ClientExtensionTypeID.HasValue Then .TaxAuthorityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(silosClientExtensionType.Fields.TAXAUTHORITYNAME, True)
                ' A new record looks up the tax authority name only when a tax authority was
                ' resolved. Otherwise the field keeps its current value.
                If Not .ClientExtensionTypeID.HasValue AndAlso .TaxAuthorityID.HasValue Then .TaxAuthorityNameTextBox.Value = RENNONOR.DataLayer.TaxAuthority.Get(False, .TaxAuthorityID).GetSingleValue(Of String)(silosTaxAuthority.Fields.TAXAUTHORITYNAME, True)

                'Enable control events
                WFSV.IsSuppressEvents = False

                'Reset flags
                Me.IsDirty = False

            End With

        End Sub

#End Region

#Region "Screen Data Initialization"

        ''' <summary>
        ''' Only the extension date receives an initial value. This must run after RefreshControls
        ''' so that it captures the value loaded from the record.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields
                ' Storing initial values for the concurrency trap.
                .ExtensionDateDatePicker.InitialValue = .ExtensionDateDatePicker.Value
            End With

        End Sub

#End Region

#Region "Validations"

        ''' <summary>
        ''' Errors are joined with newlines into one message box. The function returns True exactly
        ''' when the list is empty, and the list starts empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim errors As New List(Of String)

                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                End If

                Return (errors.Count = 0)

            End With
        End Function


#End Region

#Region "Save and Delete"

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim pr As ProcResult

                ' The current ID is passed, which is Nothing for a new record, with the selected
                ' values and the client. The tax year textbox value is cast to Integer? for the
                ' call.
                pr = RENNONOR.DataLayer.ClientExtensionType.Save(.ClientExtensionTypeID, .ExtensionDateDatePicker.Value, .ExtensionStatusIDComboBox.SelectedValue, .ExtensionTypeIDComboBox.SelectedValue, CType(.TaxYearTextBox.Value, Integer?), .ClientID)

                If pr.Success Then

                    ' The returned value becomes the ID, so a later save or delete passes it
                    ' instead of Nothing.
                    .ClientExtensionTypeID = pr.ReturnValue
                    Me.IsDirty = False

                Else

                    ' Only failures that are not validation failures are logged, but the user
                    ' message is shown for every failure.
                    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                    MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)

                End If

                ' The row-version flag is copied on success and on failure, so the configuration
                ' always reflects the latest save attempt.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

                Return pr.Success

            End With

        End Function

        ''' <summary>
        ''' Deletes by the current ID. A failure is handled as in Main_Save: it is logged only when
        ''' it is not a validation failure, shown to the user, and reported by returning False.
        ''' </summary>
        Public Function Delete() As Boolean

            Dim pr As ProcResult

            pr = RENNONOR.DataLayer.ClientExtensionType.Delete(_cfg.Fields.ClientExtensionTypeID, Nothing)
            If pr.Success Then
                Return True
            Else
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If

        End Function


#End Region

    End Class

End Namespace
