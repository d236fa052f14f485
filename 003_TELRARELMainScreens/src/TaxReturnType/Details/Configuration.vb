' Drives a tabbed maintenance screen with three tabs: a main grid, a tax-period tab and an
' income-type tab, each with its own grid, save and cancel buttons. Initialise checks the "TDO
' Data Admin" permission, then builds the Fields, DataBinder, BusinessLogic, Controller and View
' helpers that all share this object. ShowScreen clears every filter and cached grid, then calls
' Refresh, which on its first run applies the tab and filter choices from SpawnParameters and then
' reloads only the selected tab. Errors from Initialise or Refresh go to SetAbortAndClose and are
' then reported through MainForm.ScreenCriticalError.
#Region " Header "

Imports TELRAREL.Common
Imports TELRAREL.Common.DTO.Base
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports RalnoRo.Framework.Constants
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Interfaces

#End Region

Namespace TaxReturnType.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
#Region " Declare Variables "

    ''' <summary>
    ''' Each helper is created only when still Nothing, so a repeated Initialise reuses the existing
    ''' instances and the event wiring done by Controller.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Raised only while Refresh sets filter values or rebuilds a tab's filters, and lowered
    ''' straight afterwards, so other code can tell programmatic filter changes from user ones.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    ''' <summary>
    ''' Set True after a tab's first full refresh; while False, the next Refresh of that tab
    ''' rebuilds its filters. Initialise resets both flags.
    ''' </summary>
    Public Property TaxReturnTypeTaxPeriodTab_IsInitialised As Boolean = False
    Public Property TaxReturnTypeIncomeTypeTab_IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region
#Region " Properties "

    ' Screen NOT Full Qualify (DataBinding complains that there are two "BusinessLogic" with same partial ref name)
    Friend ReadOnly Property Screen()
        Get
            ' With no As clause this property is typed Object, so calls such as
            ' Screen.ActiveControl and Screen.GetNextControl are late-bound.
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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control inside the content panel has the name
            ' "CancelButton".
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region
#Region " Constructors "


#End Region
#Region " Initialise Maintenance Screen + Refresh "


    ''' <summary>
    ''' Resets IsInitialised and both tab flags so the following ShowScreen and Refresh apply
    ''' SpawnParameters again and rebuild the tab filters.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        TaxReturnTypeTaxPeriodTab_IsInitialised = False
        TaxReturnTypeIncomeTypeTab_IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "TaxReturnType.Details"
        ScreenTitle = "TDO Versions"

        ' The permission check comes before any helper is built, so on a first call that is
        ' denied, Fields and the other helpers stay Nothing.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Data Admin") = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Data Admin"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try

            ' The order matters: the Controller constructor reads Fields and BusinessLogic to
            ' attach its handlers, so both must exist before it runs.
            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

            ' The default tab is selected before the View initialises, so the first Refresh has a
            ' selected tab to switch on.
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' Runs after either catch branch, so any failure here is reported as a critical error
            ' on the main form.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies permissions only to the tabs, the save buttons and the filter controls; the grids
    ''' and cancel buttons are not touched here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeTaxPeriodTab.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeIncomeTypeTab.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .TaxReturnTypeIncomeType_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed so that clearing the filters and grids does not fire their change
        ' handlers. Suppression is lifted before Refresh, so the filter values Refresh sets do
        ' raise events.
        WFSV.IsSuppressEvents = True


        ' Clears the cached filter item along with the visible filter, so a reopened screen starts
        ' with no tax-return-type filter and the active checkbox unchecked.
        TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.TaxReturnTypeID_CACHEITEM = Nothing
        Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
        Fields.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.IsChecked = False

        TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.TaxReturnTypeID_CACHEITEM = Nothing
        Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
        Fields.TaxReturnTypeIncomeType_IsActiveFilterCheckBox.IsChecked = False

        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        TaxReturnTypeTaxPeriodGrid_DATA.CacheItem = Nothing
        Fields.TaxReturnTypeTaxPeriodGrid.Clear()

        TaxReturnTypeIncomeTypeGrid_DATA.CacheItem = Nothing
        Fields.TaxReturnTypeIncomeTypeGrid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()
        ' IsInitialised becomes True only after the first Refresh, so the SpawnParameters blocks
        ' run once per Initialise. For example, if the tax-period tab is requested with type ID 5,
        ' the first show selects that tab and sets its combo to 5; later refreshes keep whatever
        ' the user picks.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try


            Fields.Tabs.SuspendDrawing()

            IsContentShowing = True

            ' Put this before the TAB shows.
            If Not IsInitialised Then
                If SpawnParameters.IsTaxReturnTypeTaxPeriodTab Then
                    Fields.Tabs.SelectTab("TaxReturnTypeTaxPeriod")
                    IsScreenTabFilterRefreshInProgress = True
                    If SpawnParameters.TaxReturnTypeTaxPeriod_TaxReturnTypeID.HasValue Then
                        Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue = SpawnParameters.TaxReturnTypeTaxPeriod_TaxReturnTypeID
                    End If
                    IsScreenTabFilterRefreshInProgress = False
                End If

            End If

            ' If both tab flags are set in SpawnParameters, both blocks run and the income-type
            ' tab is selected last, so it is the one shown.
            If Not IsInitialised Then
                If SpawnParameters.IsTaxReturnTypeIncomeTypeTab Then
                    Fields.Tabs.SelectTab("TaxReturnTypeIncomeType")
                    IsScreenTabFilterRefreshInProgress = True
                    If SpawnParameters.TaxReturnTypeIncomeType_TaxReturnTypeID.HasValue Then
                        Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue = SpawnParameters.TaxReturnTypeIncomeType_TaxReturnTypeID
                    End If
                    IsScreenTabFilterRefreshInProgress = False
                End If

            End If

            ' Put this before the TAB shows.
            Select Case Fields.Tabs.SelectedTab
                ' Only the selected tab's grids are reloaded here; the other tabs are left as they
                ' are.
                Case "Grid"
                    'GRID
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Stops as soon as the grid refresh has flagged an abort; the Finally block
                    ' still runs.
                    If IsAbortAndClose Then Return
                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Other, Nothing)


                Case "TaxReturnTypeTaxPeriod"
                    IsScreenTabFilterRefreshInProgress = True
                    ' Filters are rebuilt on the first visit to the tab, or when the cached filter
                    ' data no longer passes IsValid against the current Fields.
                    If Not TaxReturnTypeTaxPeriodTab_IsInitialised OrElse Not TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.IsValid(Fields) Then
                        DataBinder.RefreshTabFilters_TaxReturnTypeTaxPeriodTab()
                    End If
                    IsScreenTabFilterRefreshInProgress = False

                    If IsContentShowing Then _businessLogic.RefreshGrids_TaxReturnTypeTaxPeriodTab(Nothing, Nothing)
                    If IsAbortAndClose Then Return
                    _businessLogic.TaxReturnTypeTaxPeriod_RefreshControlPermissions(UserInteractionType.Other, Nothing)
                    TaxReturnTypeTaxPeriodTab_IsInitialised = True

                Case "TaxReturnTypeIncomeType"
                    IsScreenTabFilterRefreshInProgress = True
                    If Not TaxReturnTypeIncomeTypeTab_IsInitialised OrElse Not TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.IsValid(Fields) Then
                        DataBinder.RefreshTabFilters_TaxReturnTypeIncomeTypeTab()
                    End If
                    IsScreenTabFilterRefreshInProgress = False

                    If IsContentShowing Then _businessLogic.RefreshGrids_TaxReturnTypeIncomeTypeTab(Nothing, Nothing)
                    If IsAbortAndClose Then Return
                    _businessLogic.TaxReturnTypeIncomeType_RefreshControlPermissions(UserInteractionType.Other, Nothing)
                    TaxReturnTypeIncomeTypeTab_IsInitialised = True

            End Select

            SelectInitialControl()

            ' Menu counts are refreshed only when the helper flag asks for it.
            If Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' On an abort, and only while IsNotValidation is True, the dirty flag is cleared and
            ' the main grid's permissions are recomputed, whichever tab is selected, before the
            ' critical error is reported.
            If IsAbortAndClose AndAlso IsNotValidation Then
                DataBinder.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Other, Nothing)
                MainForm.ScreenCriticalError(Me)
            End If

        End Try


    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' The View builds the layout panel. It must already exist, which Initialise ensures.
        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()

        ' Guards against tab navigation before Initialise has built Fields.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return

        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()

        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return

        Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' When no initial control is set, focus is left where it is.
        If InitialControl Is Nothing Then Return

        InitialControl.Focus()
        InitialControl.Select()
    End Sub


    ''' <summary>
    ''' Recursive steps skip controls whose TabStop is False. currentIndex counts the calls: the
    ''' default first call makes it 1, and the 51st call returns Nothing, so a chain of more than 50
    ''' non-tab-stop controls yields no control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

        If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        End If

        Return nextControl

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' The WinForms arguments are tabStopOnly, nested and wrap, so selection skips non-tab-stop
        ' controls, enters child containers and wraps from the last control back to the first.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

#End Region
End Class

End Namespace
