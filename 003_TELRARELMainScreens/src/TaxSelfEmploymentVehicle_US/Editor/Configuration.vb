' Runs an editor dialog for one vehicle record linked to a self-employment entry on a tax return.
' Initialise checks the user's permission for a security group and then creates Fields,
' DataBinder, BusinessLogic, Controller and View. ShowScreen clears the shared SCREENDATA cache
' and calls Refresh, which has DataBinder reload the record from the data layer and copy it into
' the controls while events are suppressed. Controller routes control events to BusinessLogic
' handlers. DataBinder checks mileage minimums before a save and then saves or deletes through the
' data layer. A ScreenDataException thrown during loading marks the screen to abort and close.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.HELPERS
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmploymentVehicle_US.Editor

''' <summary>
''' Screen configuration that owns the screen's parts and drives initialisation, refresh and focus
''' movement.
''' </summary>
Public Class Configuration
#Region "SCREEN CONFIGURATION"
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Initialise"

#Region "Screen Specific Fields"

#Region "Dialogs and Intialisation State Declarations"

#End Region

#Region "Control Declarations"
#End Region

  ''' <summary>
  ''' These parts are created only when still Nothing, so a repeated Initialise call reuses the
  ''' existing instances.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Public Property SpawnParameters As SpawnParameters
  ''' <summary>
  ''' Defaults are close after save and no reset after save.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ''' <summary>
  ''' DialogForm is returned as Object, so calls such as ActiveControl, GetNextControl and
  ''' SelectNextControl made through Screen are resolved at run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' Compares by control name, so this is True only when the focused control's Name is exactly
  ''' "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Sets IsInitialised to False so the next Refresh does a full reload, and clears any abort state
  ''' left from an earlier run.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 620
    DialogHeight = 371
    ScreenName = "TaxSelfEmploymentVehicle_US.Editor"
    ScreenTitle = "US Self-Employment Vehicle"

    ' The permission check comes before any part is built. On AccessDenied the sub exits and every
    ' part is left uncreated.
    With RalnoRo.WinForms.Settings.WFSV.CurrentUser
      If .SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If
    End With

    Try

      ' Order matters here. Controller reads .Fields and .BusinessLogic in its constructor to
      ' attach handlers, so both must exist before it is created.
      If Fields Is Nothing Then
        _fields = New Fields(Me)
      End If

      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If

      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If

      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If

      If _view Is Nothing Then
        _view = New View(Me)
      End If

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Reports a critical error to MainForm whenever either catch block set the abort flag.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Applies permissions to each input, its label, and the Save and Delete buttons.
  ''' MainCancelButton is not in this list.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions

    With Fields
      .BusinessMileageCountTextBox.ControlPermissions.ApplyPermissionType()
      .BusinessMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CarServiceDateDatePicker.ControlPermissions.ApplyPermissionType()
      .CarServiceDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .CommutingMileageCountTextBox.ControlPermissions.ApplyPermissionType()
      .CommutingMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PersonalMileageCountTextBox.ControlPermissions.ApplyPermissionType()
      .PersonalMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .VehicleNameTextBox.ControlPermissions.ApplyPermissionType()
      .VehicleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TaxSelfEmploymentIDComboBox.ControlPermissions.ApplyPermissionType()
      .TaxSelfEmploymentIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached items are cleared. Because IsInitialised is still
    ' False, the Refresh that follows does a full reload.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Pressing Enter in the dialog clicks the Save button.
    DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
    ' Runs after Refresh, so the date picker's loaded value becomes its initial value.
    DataBinder.SetControlInitialValues
    ' Set last. From here on, Refresh reloads controls only when the binder is dirty or SCREENDATA
    ' is invalid.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Example: after the first show, with IsInitialised True, IsDirty False and valid data, the
      ' controls are not reloaded. Only permissions, state, focus and the menu are refreshed.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Query)
      _businessLogic.RefreshState()
      SelectInitialControl()
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Unlike Initialise, a critical error is raised here only when the abort is also flagged as
      ' not a validation failure.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

#End Region

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    ' Key handling is delegated entirely to BusinessLogic.
    _businessLogic.KeyDown(key)
  End Sub

  ''' <summary>
  ''' Focuses InitialControl when one is set. Otherwise it falls back to the first tab stop.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub

#Region "Focus Control"

  ''' <summary>
  ''' Walks past controls whose TabStop is False by recursing from each one, with currentIndex
  ''' counting the steps. Example: from A the next control is B with TabStop False, so the walk
  ''' recurses from B and returns C at step 2 if C is a tab stop. Every recursive step moves forward
  ''' even when the first call went backward. Past limit steps, the result is Nothing.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
      Return Me.GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    Else
      Return nextControl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Only tab stops are chosen, nested containers are searched, and the search wraps at the end.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop. If that is a NonMaskedTextBox, its
    ' selection is also reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

#End Region

End Class

''' <summary>
''' Immutable set of three flags, assigned only through the constructor.
''' </summary>
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasProformaData As Boolean

  Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.HasProformaData = HasProformaData
  End Sub

End Structure

Public Class Controller

  ''' <summary>
  ''' Handlers are attached once, when the controller is built. Nothing here removes them, so they
  ''' stay attached for as long as the controls and BusinessLogic exist.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.BusinessMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.BusinessMileageCountTextBox_TextChanged
      AddHandler .Fields.CarServiceDateDatePicker.ValueChanged, AddressOf .BusinessLogic.CarServiceDateDatePicker_ValueChanged
      AddHandler .Fields.CommutingMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.CommutingMileageCountTextBox_TextChanged
      AddHandler .Fields.PersonalMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.PersonalMileageCountTextBox_TextChanged
      AddHandler .Fields.VehicleNameTextBox.TextChanged, AddressOf .BusinessLogic.VehicleNameTextBox_TextChanged
      AddHandler .Fields.TaxSelfEmploymentIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxSelfEmploymentIDComboBox_SelectedValueChanged
    End With
  End Sub

End Class

Public Class DataBinder
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared after a successful reload or save. A True value makes Configuration.Refresh reload the
  ''' controls.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#Region "Screen Load Data"
  ''' <summary>
  ''' With a vehicle ID, the record is fetched. A failed fetch throws, and a result that is not
  ''' exactly one row throws with the second flag True. Without an ID (a new record), the cache is
  ''' set to Nothing.
  ''' </summary>
  Private Sub LoadScreenData()
    Dim screenFields As Fields = _cfg.Fields

    If screenFields.TaxSelfEmploymentVehicleID IsNot Nothing Then
      Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(screenFields.TaxSelfEmploymentVehicleID, Nothing)
      If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
      If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
      SCREENDATA.CacheItem = cacheItem
    Else
      SCREENDATA.CacheItem = Nothing
    End If

  End Sub
#End Region

#Region "Screen Refresh"
  Public Sub RefreshControls()
    With _cfg.Fields

      ' The Finally block turns event suppression back on even when loading throws.
      WFSV.IsSuppressEvents = True
      Try

      ' First load only: every value is cleared and the vehicle ID is taken from the spawn
      ' parameters. Later reloads keep the current ID, such as one assigned by Main_Save.
      If Not _cfg.IsInitialised Then
        .HasNoProformaData = False
        .HasProformaData = False
        .TaxReturnID = Nothing
        .TaxSelfEmploymentVehicleID = Nothing
        .BusinessMileageCountTextBox.Value = Nothing
        .CarServiceDateDatePicker.Value = Nothing
        .CommutingMileageCountTextBox.Value = Nothing
        .PersonalMileageCountTextBox.Value = Nothing
        .VehicleNameTextBox.Value = Nothing
        .TaxSelfEmploymentIDComboBox.SelectedValue = Nothing
        .TaxSelfEmploymentVehicleID = _cfg.SpawnParameters.TaxSelfEmploymentVehicleID
      End If


      LoadScreenData()
      ' The early exit returns before any cached value is read into the controls.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'ScreenData
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        ' Each read is guarded by the ID check because SCREENDATA.CacheItem is Nothing for a new
        ' record.
        .HasNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmploymentVehicle.Fields.HasNoProformaData, True)
      End If
      If .HasNoProformaData Then
        .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: *"
      Else
        .VehicleNameTextBox_Label.Caption = "Vehicle Name / Registration: "
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmploymentVehicle.Fields.HasProformaData, True)
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxSelfEmploymentVehicle.Fields.TaxReturnID, True)
      End If
      ' For a new record, the tax return comes from the spawn parameters, and only on the first
      ' load.
      If .TaxSelfEmploymentVehicleID Is Nothing AndAlso Not _cfg.IsInitialised Then
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .BusinessMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxSelfEmploymentVehicle.Fields.BusinessMileageCount, True)
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .CarServiceDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Date))(TaxSelfEmploymentVehicle.Fields.CarServiceDate, True)
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .CommutingMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxSelfEmploymentVehicle.Fields.CommutingMileageCount, True)
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .PersonalMileageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxSelfEmploymentVehicle.Fields.PersonalMileageCount, True)
      End If
      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .VehicleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmploymentVehicle.Fields.VehicleName, True)
      End If

      ' The combo gets ReadWrite dependency permission and a list only when a tax return is known.
      ' The list is filtered by TaxReturnID, with TaxSelfEmploymentID as the value and
      ' BusinessFullName as the text.
      If .TaxReturnID IsNot Nothing Then
        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(.TaxReturnID, Nothing, False, True, Nothing)
        If Not SCREENDATA.TaxSelfEmploymentIDComboBox_CacheItem.Success Then Throw New ScreenDataException(SCREENDATA.TaxSelfEmploymentIDComboBox_CacheItem, False, False)
        .TaxSelfEmploymentIDComboBox.Initialize(SCREENDATA.TaxSelfEmploymentIDComboBox_CacheItem.Data, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USSimpleList.Fields.TaxSelfEmploymentID, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USSimpleList.Fields.BusinessFullName)
      Else
        .TaxSelfEmploymentIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
      End If

      If .TaxSelfEmploymentVehicleID IsNot Nothing Then
        .TaxSelfEmploymentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxSelfEmploymentVehicle.Fields.TaxSelfEmploymentID, True)
      End If
      If .TaxSelfEmploymentVehicleID Is Nothing AndAlso Not _cfg.IsInitialised Then
        .TaxSelfEmploymentIDComboBox.SelectedValue = _cfg.SpawnParameters.TaxSelfEmploymentID
      End If


      WFSV.IsSuppressEvents = False
      Me.IsDirty = False
      Finally
        WFSV.IsSuppressEvents = False
      End Try
    End With

  End Sub

  ''' <summary>
  ''' Only the date picker records an initial value.
  ''' </summary>
  Public Sub SetControlInitialValues

    With _cfg.Fields

      .CarServiceDateDatePicker.InitialValue = .CarServiceDateDatePicker.Value

    End With

  End Sub

#End Region

  ''' <summary>
  ''' Mileage values that are Nothing are skipped. Each value below its box's MinValue adds a line,
  ''' and all lines are shown in one message separated by CRLF. The result is True only when no
  ''' lines were added. Example: if Business Miles were -5 with a MinValue of 0, one line is shown
  ''' and the result is False.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim ErrorList As New List(Of String)
      'Mileage Counts
      If .BusinessMileageCountTextBox.Value IsNot Nothing Then
        If .BusinessMileageCountTextBox.Value < .BusinessMileageCountTextBox.MinValue Then
          ErrorList.Add($"* Business Miles is less than the minimum value ({.BusinessMileageCountTextBox.MinValue})")
        End If
      End If
      If .CommutingMileageCountTextBox.Value IsNot Nothing Then
        If .CommutingMileageCountTextBox.Value < .CommutingMileageCountTextBox.MinValue Then
          ErrorList.Add($"* Commuting Miles is less than the minimum value ({.CommutingMileageCountTextBox.MinValue})")
        End If
      End If
      If .PersonalMileageCountTextBox.Value IsNot Nothing Then
        If .PersonalMileageCountTextBox.Value < .PersonalMileageCountTextBox.MinValue Then
          ErrorList.Add($"* Personal Miles is less than the minimum value ({.PersonalMileageCountTextBox.MinValue})")
        End If
      End If
      If ErrorList.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorList), False)
      End If
      Return ErrorList.Count = 0
    End With
  End Function

#Region "Screen Save"
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      'Save
      Dim result As ProcResult = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Save(.TaxSelfEmploymentVehicleID, .TaxSelfEmploymentIDComboBox.SelectedValue, .VehicleNameTextBox.Value, .CarServiceDateDatePicker.Value, .BusinessMileageCountTextBox.Value, .CommutingMileageCountTextBox.Value, .PersonalMileageCountTextBox.Value, Nothing, Nothing)

      If result.Success Then
        ' Storing the returned ID makes later saves and reloads treat the record as existing.
        .TaxSelfEmploymentVehicleID = result.ReturnValue
        Me.IsDirty = False
      Else
        ' Only failures that are not validation failures are logged. The user message is shown
        ' either way.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' Copied whatever the outcome, so a failed save also updates the row-version flag.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success
    End With
  End Function

#End Region

#Region "Screen Delete"

  ''' <summary>
  ''' On success it returns True and leaves the vehicle ID and IsDirty unchanged. On failure it logs
  ''' only errors that are not validation failures, shows the user message and returns False.
  ''' </summary>
  Public Function Delete() As Boolean
    Dim result As ProcResult = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Delete(_cfg.Fields.TaxSelfEmploymentVehicleID, Nothing, Nothing)
    If result.Success Then
      Return True
    Else
      If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
      MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      Return False
    End If
  End Function

#End Region

End Class
End Namespace
