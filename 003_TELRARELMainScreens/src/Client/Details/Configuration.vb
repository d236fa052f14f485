' Sets up the Client.Details screen: it creates the fields, custom methods, data binder, business
' logic, controller and view helpers, hands each one this configuration, and lets them reach one
' another through its properties. Initialise first checks the user's permission for the "Clients
' Basic Info" security group, then creates any missing helpers, selects the default tab and
' initialises the view. ShowScreen clears the cached screen and combo-box items, calls Refresh,
' sets the controls' initial values and then marks the screen initialised. Refresh reloads the
' controls only when needed, then updates permissions, subtitle, state and traffic light. Focus
' and tab navigation go through the content panel, which is looked up by id each time.
Option Explicit On
Option Infer On
Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Structures.ScreenDataException
Imports TELRAREL.Main.Screens.Client.Details

Namespace Client.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
#Region "Friends Variables"
    ''' <summary>
    ''' These helpers are created only in Initialise and stay Nothing until it succeeds, including
    ''' when access is denied.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region "Private Variables"
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
#End Region
#Region "Properties"

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl, GetNextControl and SelectNextControl are
    ''' resolved at run time by late binding. The panel is found again on every access rather than
    ''' cached.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            ' _fields is declared in the base class; the cast gives it this screen's Fields type,
            ' and it is Nothing until Initialise creates it.
            Return CType(Me._fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Overridden Functions"
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Clearing the flag makes Refresh reload the controls until ShowScreen sets it again.
        Me.IsInitialised = False
        ' Resets any earlier abort state so that the Finally block below reports only failures
        ' from this call.
        Me.ClearAbortAndClose()
        Me.ScreenName = "Client.Details"
        Me.ScreenTitle = "Client Details"
        ' =====================================================================
        ' CHECK SECURITY
        ' =====================================================================
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Clients Basic Info", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' Returns before the Try block, so on this call no helpers are created and no critical
            ' error is raised.
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Clients Basic Info"),
                             "You do not have permission to access to this screen")
            Return
        End If

        Try
            ' Each helper is created only when missing, so a second Initialise keeps the existing
            ' instances and their state.
            If IsNothing(Fields) Then
                Me._fields = New Fields(Me)
            End If

            If IsNothing(_customMethods) Then
                _customMethods = New CustomMethods(Me)
            End If

            If IsNothing(Me._dataBinder) Then
                Me._dataBinder = New DataBinder(Me)
            End If

            If IsNothing(Me._businessLogic) Then
                Me._businessLogic = New BusinessLogic(Me)
            End If

            If IsNothing(Me._controller) Then
                Me._controller = New Controller(Me)
            End If

            If IsNothing(Me._view) Then
                Me._view = New View(Me)
            End If

            Me._customMethods.Initialise()                                                                      ' The custom methods class, not often utilised
            Me.Fields.Tabs.SelectDefaultTab(True)                                                               ' When the controller is created, it accesses the control for the first time, and so that the controls are spawned in he correct order with regards to the tabs
            ' The view is initialised only after the default tab is selected, so the control order
            ' follows the tab order described above.
            Me._view.Initialise()

        Catch screenDataEx As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message into the abort,
            ' while any other exception aborts with the exception alone.
            SetAbortAndClose(screenDataEx, screenDataEx.Message, screenDataEx.ParameterText, screenDataEx.UserErrorMessage)

        Catch Ex As Exception
            SetAbortAndClose(Ex)

        Finally
            ' The abort flag is set only by the two catch blocks, so the main form hears of a
            ' critical error only when initialisation threw.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each control applies its own configured permission type, and labels are handled separately
    ''' from their controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .AdminUIDComboBox.ControlPermissions.ApplyPermissionType()
            .AdminUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .AffiliationIDComboBox.ControlPermissions.ApplyPermissionType()
            .AffiliationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .BirthDateTextBox.ControlPermissions.ApplyPermissionType()
            .BirthDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientExportStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientExportStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientRefTextBox.ControlPermissions.ApplyPermissionType()
            .ClientRefTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompositeEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeSocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CorrespondenceFullAddressTextBox.ControlPermissions.ApplyPermissionType()
            .CorrespondenceFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentCountryIDComboBox.ControlPermissions.ApplyPermissionType()
            .CurrentCountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
            .FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .HasTaxReturnReminderCheckBox.ControlPermissions.ApplyPermissionType()
            .HasTaxReturnReminderCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .HasTwoFactorCheckBox.ControlPermissions.ApplyPermissionType()
            .HasTwoFactorCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .HasUserCheckBox.ControlPermissions.ApplyPermissionType()
            .HasUserCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .LastConfirmedTaxYearTextBox.ControlPermissions.ApplyPermissionType()
            .LastConfirmedTaxYearTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox.ControlPermissions.ApplyPermissionType()
            .LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
            .MiddleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OccupationTextBox.ControlPermissions.ApplyPermissionType()
            .OccupationTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OfficeIDComboBox.ControlPermissions.ApplyPermissionType()
            .OfficeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PhoneCodeCountryIDComboBox.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox.ControlPermissions.ApplyPermissionType()
            .PhoneNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ResidentialFullAddressTextBox.ControlPermissions.ApplyPermissionType()
            .ResidentialFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SalesPersonUIDComboBox.ControlPermissions.ApplyPermissionType()
            .SalesPersonUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SentToCCHTextTextBox.ControlPermissions.ApplyPermissionType()
            .SentToCCHTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .SpouseEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxContactUIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxContactUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .CCHResponseTextTextBox.ControlPermissions.ApplyPermissionType()
            .DeleteButton.ControlPermissions.ApplyPermissionType()
            .MarkAsReadyToSendToCCHButton.ControlPermissions.ApplyPermissionType()
            .AddProjectButton.ControlPermissions.ApplyPermissionType()
            .Main_EditTaxReturnButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .CCHExportErrorTab.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Drawing is suspended before the caches are cleared; Refresh, called below, resumes
        ' drawing in its own Finally block.
        Me.Fields.Tabs.SuspendDrawing()
        ' The global event-suppression flag stays set only while the cached items are cleared, and
        ' it is turned off again before Refresh so that refresh-time handlers run normally.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.AdminUIDComboBox_CACHEITEM = Nothing
        SCREENDATA.AffiliationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CurrentCountryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.OfficeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SalesPersonUIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxContactUIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this first Refresh always reloads the controls.
        ' Initial values are then set, and only after that is the screen marked initialised.
        Me.Refresh()
        DataBinder.SetControlInitialValues()
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Because Or is not short-circuiting, IsDirty is read even on the first load. Controls
            ' reload when any condition holds: for example, an initialised, clean screen with
            ' valid data skips the reload, while the same screen with IsDirty set reloads.
            If Not Me.IsInitialised Or Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                Me._dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            ' Only the Main tab refreshes control permissions here; the CCHExportError case does
            ' nothing.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Main"
                    Me._businessLogic.Main_RefreshControlPermissions()

                Case "CCHExportError"
            End Select

            ' The subtitle, state, initial focus and traffic light are updated on every refresh,
            ' whether or not the controls were reloaded.
            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
            Me._businessLogic.RefreshState()
            SelectInitialControl()
            Me._businessLogic.ApplyTrafficLight()
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch screenDataEx As ScreenDataException
            SetAbortAndClose(screenDataEx, screenDataEx.Message, screenDataEx.ParameterText, screenDataEx.UserErrorMessage)

        Catch Ex As Exception
            SetAbortAndClose(Ex)

        Finally
            ' When an abort happens outside validation, the dirty flag is cleared and the Main
            ' permissions are reapplied before the critical error is raised. Drawing is resumed in
            ' every case.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                Me._dataBinder.IsDirty = False
                Me._businessLogic.Main_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If
            Me.Fields.Tabs.ResumeDrawing()

        End Try
    End Sub

    ''' <summary>
    ''' Depends on Initialise having created _view.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return Me._view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The guard covers the case where Initialise returned early on access denied and Fields was
    ''' never created.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' InitialControl comes from the base class. When it is not set, focus falls back to the
        ' first tab-stop control of the content panel.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order and skips controls whose TabStop is False. Each call
    ''' adds one to currentIndex, and once it passes limit the method returns Nothing: with the
    ''' defaults, the first call makes it 1 and the 51st call stops the search.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        End If
        Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Only controls with TabStop set are considered, nested controls are included, and the
        ' search wraps from the last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the panel itself selects its first tab-stop control. If that control is a
        ' NonMaskedTextBox, its selection is then reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

End Class
End Namespace
