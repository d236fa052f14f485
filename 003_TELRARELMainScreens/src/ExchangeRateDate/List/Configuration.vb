Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ExchangeRateDate.List

    ''' <summary>
    ''' Screen configuration that owns the fields, custom methods, data binder, business logic,
    ''' controller and view, builds each once, and runs the initialise, show and refresh cycle.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Constructors "

#End Region

#Region " Declarations "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region


        Public Sub New()
            ' Starts True so the first Refresh with valid filters shows the content panel, because
            ' IsContentShowing copies this flag.
            IsFilterButtonClicked = True
        End Sub


#Region " Properties "

        ' ----------------------------------------
        ' Standard WinForms Properties
        ' ----------------------------------------          
        Public Property IsFilterButtonClicked As Boolean 

        ' ----------------------------------------
        ' Initial Values
        ' ----------------------------------------
        Public Property SpawnParameters As SpawnParameters 

        ' ----------------------------------------
        ' Custom Methods
        ' ----------------------------------------
        Friend Property CustomMethodResult As ICustomMethodResult 

        ' ----------------------------------------
        ' Properties
        ' ----------------------------------------
        Friend ReadOnly Property Screen
            Get
                ' The content panel; IsCancelButtonActive, GetNextControl and SelectNextControl
                ' all work within this panel.
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Matches on the control name only, so renaming the cancel button changes this result.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' ----- Active Control
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property       

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Initialise "

        ''' <summary>
        ''' Can run more than once. It clears IsInitialised and any abort state each time, but
        ''' builds the helper objects only while they are still Nothing.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            IsInitialised = False
            ClearAbortAndClose()

            ' ----------------------------------------
            ' Policies: Screen Name
            ' ----------------------------------------
            ScreenName = "ExchangeRateDate.List"
            ScreenTitle = "Daily Exchange Rates"

            ' ----------------------------------------
            ' Checks: Access Denied
            ' ----------------------------------------
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = PermissionType.AccessDenied Then
                ' This exits before the Try, so Fields and the other helpers are never created and
                ' the Finally's critical error path is not reached.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group",
                                           "Admin"),
                             "You do not have permission to access to this screen"
                            )
                Exit Sub
            End If

            ' ----------------------------------------
            ' Controls
            ' ----------------------------------------
            Try
                ' ----- Instantiate Fields - Only Instantiates Once
                If _fields Is Nothing Then _fields = New Fields(Me)

                ' ----- Instantiate Custom Methods - Only Instantiates Once
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                ' ----- Instantiate Data Binder - Only Instantiates Once
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                ' ----- Instantiate Business Logic - Only Instantiates Once
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                ' ----- Instantiate Controller - Only Instantiates Once
                If _controller Is Nothing Then _controller = New Controller(Me)

                ' ----- Instantiate View - Only Instantiates Once
                If _view Is Nothing Then _view = New View(Me)

                ' ----- Call Custom Methods
                _customMethods.Initialise()

                ' Controller must be built after Fields and BusinessLogic, because its constructor
                ' wires Fields events to BusinessLogic handlers. The default tab is selected
                ' before the view initialises.
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' ScreenDataException carries a parameter text and a user message. Any other
                ' exception is passed on its own.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' ----- Critical Error - Valiadion handled by BusinessLogic.ValidateAll
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#End Region

#Region " Apply Initial Permissions "

        ''' <summary>
        ''' Each control with a permission type needs its own line here. A control left out keeps
        ''' whatever state it had.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                ' ----------------------------------------
                ' Button Functions
                ' ----------------------------------------     
                .EditCSVImport_ExchangeRateDateButton.ControlPermissions.ApplyPermissionType()
                .ViewExchangeRateDateImportButton.ControlPermissions.ApplyPermissionType()

                ' ----------------------------------------
                ' Grid
                ' ----------------------------------------
                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()

                ' ----------------------------------------
                ' Filters: ComboBoxes
                ' ----------------------------------------
                .CurrencyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ExchangeRateSourceIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                ' ----------------------------------------
                ' Filters: DateTimePickers
                ' ----------------------------------------
                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

#End Region
#Region " Show Screen "

        ''' <summary>
        ''' Event handlers are suppressed while the cached filter and grid values are cleared, so
        ''' clearing them fires no change handlers. Refresh then runs while IsInitialised is still
        ''' False, so controls and filters are reloaded. IsInitialised is set only after the initial
        ''' control values are applied.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' ----------------------------------------
            ' View: Defaults
            ' ----------------------------------------
            Fields.Tabs.SuspendDrawing()               

            ' ----------------------------------------
            ' Cache Items: Suppress current values and Disable Events 
            ' ----------------------------------------
            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Grid_DATA.CurrencyID_CACHEITEM = Nothing
            Grid_DATA.ExchangeRateSourceID_CACHEITEM = Nothing
            
            Fields.Grid.Clear()

            ' Events must be back on before Refresh, or the reloads it triggers would be silenced.
            WFSV.IsSuppressEvents = False

            Refresh()

            ' ----------------------------------------           
            DataBinder.SetControlInitialValues()
            ' ----------------------------------------

            IsInitialised = True
        End Sub

#End Region
#Region " Refresh "      

        Public Overrides Sub Refresh()

            Try
                ' ----------------------------------------
                ' Controls
                ' ----------------------------------------
                Fields.Tabs.SuspendDrawing()

                ' ----- Retrieve Control Data                
                If Not IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()

                ' ----- Retrieve Filters: ComboBoxes
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' Filters are reloaded on first load, after edits, or whenever the stored
                    ' filter panel data no longer matches the fields.
                    _dataBinder.RefreshMainFilters()
                End If
              
                ' ----------------------------------------
                ' Determine If Content Panel Should Show
                ' ----------------------------------------
                If Not _dataBinder.Filters_IsValid Then
                    ' ----- Hide Content Panel
                    IsContentShowing = False

                    ' ----- Select Default Tab - Required To Ensure Filter Shows For Screens With Hidden Default Tab
                    Fields.Tabs.SelectDefaultTab()

                Else
                    ' ----- Case: On Initialisation Shows All Filters And Results If All Filters Have Values
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True

                    ' ----- Show Content Panel, Except Screens That Don't Have Any Criteria - This Is Due To Confirmation Message Boxes On Initialisation That Assume The Panel Is Closed   
                    IsContentShowing = IsFilterButtonClicked
                End If               

                ' ----------------------------------------
                ' Filters: Main Panel
                ' ----------------------------------------
                ' ----- Set Visibility
                SetContentPanelVisibility(IsContentShowing)

                ' ----- Case: Refresh Tab
                ' ----- Provide no parameters to force all datasets to refresh
                Select Case Fields.Tabs.SelectedTab
                    ' Only the Grid tab has refresh work. The grid data loads only while the
                    ' content panel is showing, but grid permissions are refreshed either way.
                    Case "Grid"

                        ' ----- Refresh Grid: ComboBoxes. This is as after create done on a dataset that is not filter
                        ' ----- when reviewing we need to redo the combos
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab()
                        ' Exit Sub still runs the Finally block, which reports the critical error
                        ' and clears the dirty flag.
                        If IsAbortAndClose Then Exit Sub

                        ' ------ Defaults Grid Control Permissions
                        _businessLogic.Grid_RefreshControlPermissions()

                End Select

                ' ----- Case: Reset Scroll Bars
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' ----------------------------------------
                ' Custom Methods: Post Refresh
                ' ----------------------------------------
                CustomMethodResult = _customMethods.PostRefresh()
                ' Routed to the ScreenDataException catch, so a failed post-refresh aborts and
                ' closes the screen.
                If CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(CustomMethodResult)
                If CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)

                ' ----------------------------------------
                ' Update Business Logic State
                ' ----------------------------------------
                _businessLogic.RefreshState()

                ' ----------------------------------------
                ' Post Initialisation Task
                ' ----------------------------------------
                ' ----- Set Initial Control
                SelectInitialControl()

                ' ----- Refresh Menu Items
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' ----- Auto collapse filter panel after search if setting is configured to do so
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' The panel collapses only after a search that shows content and when the
                    ' setting is on. Otherwise it is expanded.
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally

                ' ----------------------------------------
                ' Critical Error - Valiadion handled by BusinessLogic.ValidateAll
                ' ----------------------------------------
                If IsAbortAndClose AndAlso IsNotValidation Then                   

                    ' ----- Ensure Dirty Flag Is Off So Exit Confirmation Message Not Displayed
                    DataBinder.IsDirty = False

                    ' ----- Set Control Permissions
                    BusinessLogic.Grid_RefreshControlPermissions()

                    ' ----- Critical Error
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region
#Region " View "

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region     

#Region " Key Press Events "

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            ' ----- Business Logic
            _businessLogic.KeyDown(key)
        End Sub

        ' ----- Select Next Control
        Public Overrides Sub SelectNext()
            ' Fields is Nothing when Initialise stopped on access denied, so navigation keys must
            ' tolerate it.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        ' ----- Select Previous Control
        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

#End Region

#Region " View Initial State "

        ' ----- 
        ' ----- Development Note
        ' ----- Initially filter panel was used. On inital load Application.DoEvents was required
        ' ----- to load fields data. However this caused other issues. Until focus required for
        ' ----- initial control within filter panel no longer required we revet to projects initial
        ' ----- value, else first grid.
        ' ----- 
        Public Overrides Sub SelectInitialControl()

            ' A configured initial control takes precedence over the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()

            Else
                ' ----- Set focus to the first filter
                SelectFirstFilter()
            End If
        End Sub

        ' ----------------------------------------
        ' Screen Navigation
        ' ----------------------------------------   

        ' ----- Get the next control that is a tab stop
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' The counter goes up before the check, so with the defaults (0, 50) at most 50
            ' controls are examined. If no tab stop is found by then, the result is Nothing.
            currentIndex += 1

            If currentIndex > limit Then
                GetNextControl = Nothing
            Else
                Dim nextControl As Control = DirectCast(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

                ' Controls that are not tab stops are skipped by recursing from them, each step
                ' counting towards the limit.
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                    GetNextControl = GetNextControl(nextControl, True, currentIndex, limit)
                Else
                    GetNextControl = nextControl
                End If
            End If
        End Function

        ' ----- Select the next control
        Friend Sub SelectNextControl(currentControl As Control, Optional isForward As Boolean = True)
            ' Wraps past the last control and includes nested children, visiting tab stops only.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ' ----------------------------------------
        ' Screen Criteria
        ' ----------------------------------------   

        ' ----- Set focus to first filter.
        '       There is one usage. From function SelectInitialControl.
        '       This property may not be required when view initial state is followed
        Friend Sub SelectFirstFilter()
            ' ----- Hardcoding Each Filter Is Not Required If Default Filter Shows All Filters
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

#End Region
#Region " Other "

        ''' <summary>
        ''' The filter collapse button is usable only while the content panel is visible. If the
        ''' panel is not in the dock, neither visibility nor the button changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' ----- Assume Layout Panel Only Contains One Control (ContentPanel or ValidationPanel)
                Dim screenContentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If screenContentPanel IsNot Nothing Then
                    screenContentPanel.Visible = isVisible

                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region        

    End Class
End Namespace
