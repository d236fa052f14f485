Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Graphics.Design.DPI
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Screens.ExchangeRateImport.Details
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Controls.Enums

Namespace ExchangeRateImport.Details
''' <summary>
''' Ties the screen's parts together. Initialise creates each part only when it is Nothing, so a
''' repeated call reuses the existing objects.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Shared Methods & Properties "
    ' ReSharper disable All

    Private _View As View
    Private _DataBinder As DataBinder
    Private _BusinessLogic As BusinessLogic
    Private _Controller As Controller
    Private _CustomMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(ByVal value As TELRAREL.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    ''' <summary>
    ''' Returned as Object, so calls made through Screen (ActiveControl, GetNextControl,
    ''' SelectNextControl) are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object ' LayoutPanel
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _BusinessLogic
        End Get
    End Property


    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _DataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            Return _Fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares by control name, so renaming the cancel button changes this result.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _CustomMethods
        End Get
    End Property

    ' ReSharper restore All

#End Region

    ' This code is designed to run once for the lifetime of the screen instance (screeninstancekey) on first screen navigation call.
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        ' spawnparameters can either be captured here or defined in the SpawnParameters class
        Me.SpawnParameters = spawnParameters


        ' RESET GLOBAL VARIABLES
        ' ======================
        ' Put any module level variables that need to be set to default values at the start of each screen load here
        Me.IsInitialised = False

        ' Reset screen abort and close conditions
        Me.ClearAbortAndClose()

        ' DEFINE SCREEN MODULE
        ' ====================
        ' Mandatory field. The module name of the screen.
        Me.ScreenName = "ExchangeRateImport.Details"
        'Mandatory field. The displayed title of the screen.
        Me.ScreenTitle = "Annual Exchange Rates Import"


        ' VALIDATE USER HAS PERMISSION TO ACCESS SCREEN
        ' =============================================
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = PermissionType.AccessDenied Then
            ' This check runs before the Try, so on refusal no part is created and the Finally
            ' block never runs. Code that reads Fields must allow for it being Nothing.
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Admin"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' INITIALISE OBJECTS
            ' ==================
            If Me._Fields Is Nothing Then Me._Fields = New Fields(Me)
            ' Keep this order. The Controller constructor reads Fields and BusinessLogic to attach
            ' handlers, so both must exist before the Controller is created.
            If Me._CustomMethods Is Nothing Then Me._CustomMethods = New CustomMethods(Me)
            If Me._DataBinder Is Nothing Then Me._DataBinder = New DataBinder(Me)
            If Me._BusinessLogic Is Nothing Then Me._BusinessLogic = New BusinessLogic(Me)
            If Me._Controller Is Nothing Then Me._Controller = New Controller(Me)
            If Me._View Is Nothing Then Me._View = New View(Me)

            ' INITIALISE CUSTOM METHODS
            ' =========================
            Me._CustomMethods.Initialise()

            ' INITIALISE DEFAULT TAB AND CONTROLS AS VISIBLE OR HIDDEN PER TAB PERMISSIONS
            Me.Fields.Tabs.SelectDefaultTab(True)

            ' INITIALISE SCREEN
            ' =================
            Me._View.Initialise()



        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' A ScreenDataException is a prepared error and doesn't need any exception processing code, just setting as abort close
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Set screen to abort and close any open retrievals on validation Close button selected
            Me.SetAbortAndClose(ex)
        Finally
            ' Closes current screen and displays Screen Critical Error message on Closing screen event when Abort And Close is True
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Only the five buttons and two tabs listed here get permissions applied. A new permissioned
    ''' control must be added to this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        ' Apply screen control visibility and active state for default permissions
        _Fields.CommitImportButton.ControlPermissions.ApplyPermissionType()
        _Fields.CancelImportButton.ControlPermissions.ApplyPermissionType()
        _Fields.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
        _Fields.ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ApplyPermissionType()
        _Fields.ViewExchangeRateDateButton.ControlPermissions.ApplyPermissionType()
        _Fields.ExchangeRate_ValidImportTab.ControlPermissions.ApplyPermissionType()
        _Fields.ExchangeRate_InvalidImportTab.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Initialise screen Grids here
        ' Format: GridData.CacheItem = Nothing : Me.Fields.GridControl.Clear()
        WFSV.IsSuppressEvents = True
        ' Events stay suppressed while the grids are emptied so clearing them fires no handlers.
        ' The cache is dropped so the Refresh below starts from empty grids.
        ExchangeRate_ValidImportGrid_DATA.CacheItem = Nothing : Me.Fields.ExchangeRate_ValidImportGrid.Clear()
        ExchangeRate_InvalidImportGrid_DATA.CacheItem = Nothing : Me.Fields.ExchangeRate_InvalidImportGrid.Clear()
        WFSV.IsSuppressEvents = False


        ' This command runs the refresh tab code to ensure retrieval of the grid data
        Me.Refresh()

        ' Initial values are applied after the first refresh has loaded the bound controls.
        Me.DataBinder.SetControlInitialValues()

        ' Set last, because Refresh checks this flag to decide whether to run its one-time steps.
        Me.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Runs on every refresh of the screen. Any exception ends in abort and close rather than
    ''' reaching the caller.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Bound controls are reloaded on the first refresh, and after that only when the
            ' binder reports changes.
            If Not Me.IsInitialised OrElse _DataBinder.IsDirty Then _DataBinder.RefreshControls()
            Me.IsContentShowing = True

            ' IsInitialised becomes True only at the end of ShowScreen, so PostInitialise runs
            ' once, during the first refresh.
            If Not Me.IsInitialised Then
                Me.CustomMethodResult = _CustomMethods.PostInitialise
                If Me.CustomMethodResult.HasMessage Then
                    ' A validation message closes the screen. Any other message is thrown as a
                    ' ScreenDataException, which the Catch turns into abort and close.
                    If Me.CustomMethodResult.IsValidation Then
                        ' Display a validation message and close the currently opened screen
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
                        Me.ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New TELRAREL.Common.Structures.ScreenDataException(Me.CustomMethodResult)
                    End If
                End If
            End If


            ' Look here for additions to populate binding.
            ' Note that the binding is LIVE so no need to update
            ' declared variables for saving as the glue-logic which
            ' populate the values for saving comes straight from 
            ' the binding. Calculations should be done on demand.
            ' -------------------------------------------------------
            Select Case Me.Fields.Tabs.SelectedTab

                ' These strings must match the tab names exactly. Only the selected tab's grids
                ' are retrieved on each refresh.
                Case "ExchangeRate_ValidImport"
                    If Me.IsContentShowing Then _BusinessLogic.RefreshGrids_ExchangeRate_ValidImportTab(Nothing, Nothing)
                    ' Stops here when retrieval set abort and close, so PostRefresh and
                    ' RefreshState do not run on a failed screen.
                    If Me.IsAbortAndClose Then Exit Sub


                Case "ExchangeRate_InvalidImport"
                    If Me.IsContentShowing Then _BusinessLogic.RefreshGrids_ExchangeRate_InvalidImportTab(Nothing, Nothing)
                    If Me.IsAbortAndClose Then Exit Sub

            End Select


            ' Handles the running of the CustomPostRefresh function after the screen in fully loaded. 
            ' ---------------------------------------------------------------------------------------
            Me.CustomMethodResult = _CustomMethods.PostRefresh
            ' Handle abort and close if ScreenDataException thrown from custom methods
            If Me.CustomMethodResult.IsScreenDataException Then Throw New TELRAREL.Common.Structures.ScreenDataException(Me.CustomMethodResult)
            ' Display InfoBox message if returned from custom methods
            If Me.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage, False)


            ' Refresh any other screen content that does not relate to any specific tab information
            ' Ths ignores changes made to data in other system screens when returning to this one 
            ' which could change the content of the screen.
            If Me.IsContentShowing Then _BusinessLogic.RefreshState()

            SelectInitialControl()

            ' Only called if a menu item is selected to be advised when is business logic determined appropriate
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' Enable Tab Strip redraw so selected tab gets painted
            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' A ScreenDataException is a prepared error and doesn't need any exception processing code, just setting as abort close
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Set screen to abort and close any open retrievals on validation Close button selected
            Me.SetAbortAndClose(ex)
        Finally
            ' Closes current screen and displays Screen Critical Error message on Closing screen event when Abort And Close is True
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _View.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

        ' Handles the activating of keyboard shortcuts
        ' --------------------------------------------
        Me._BusinessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

        ' Fields can still be Nothing when Initialise exited early on access denied.
        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End If

    End Sub

    Public Overrides Sub SelectPrevious()

        If Me.Fields IsNot Nothing Then
            If Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End If

    End Sub

    Public Overrides Sub SelectInitialControl()
        ' When no initial control is set, focus is left where it is.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Returns the next control in tab order that has TabStop set. Returns Nothing when there is no
    ''' next control or the call depth passes the limit.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        ' With the default limit of 50, the 51st nested call returns Nothing instead of recursing
        ' further.
        If currentIndex > limit Then Return Nothing ' prevents infinite loop
        Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit) ' Get next control recursively
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Only tab stops are chosen, nested controls are included, and the search wraps from the
        ' last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class

End Namespace
