' Builds and drives a list screen of client engagement letters. Initialise checks the user's
' permission for the "Engagement Letters" group, then creates the fields, custom methods, data
' binder, business logic, controller and view, passing this configuration to each, and initialises
' them. ShowScreen clears cached filter items and the grid while events are suppressed, then calls
' Refresh. Refresh reloads filters when needed, decides whether the content panel shows and loads
' the grid tab. Exceptions in Initialise and Refresh go to SetAbortAndClose, after which the main
' form's critical-error handler runs; the remaining members handle keys, focus and tab navigation.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace EngagementLetter.List

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ''' <summary>
  ''' Defaults to True, so the first Refresh with valid filters shows content; Refresh copies this
  ''' value into IsContentShowing.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True
  Public Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

#Region " Initialise "

  ''' <summary>
  ''' Permission is checked before any helper is built, so a denied user leaves this call after
  ''' AccessDenied without creating anything.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    Me.SpawnParameters = spawnParameters
    ' Resetting IsInitialised makes the next Refresh reload the main filters and apply spawn
    ' filter values; ShowScreen sets it back to True when it ends.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()
    Me.ScreenName = "EngagementLetter.List"
    Me.ScreenTitle = "Client Engagement Letters"

    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Engagement Letters") = PermissionType.AccessDenied Then
      AccessDenied("User has Access Denied permission for Engagement Letters Security Group", "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try
      ' Each helper is created only when it is absent, so a repeated Initialise reuses the
      ' existing instances.
      If Me._fields Is Nothing Then Me._fields = New Fields(Me)
      If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
      If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
      If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
      If Me._controller Is Nothing Then Me._controller = New Controller(Me)
      If Me._view Is Nothing Then Me._view = New View(Me)

      Me._customMethods.Initialise()

      Me.Fields.Tabs.SelectDefaultTab()

      Me._view.Initialise()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Runs after either catch branch; SetAbortAndClose sets IsAbortAndClose, and
      ' ClearAbortAndClose at the start of this method resets it.
      If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

#End Region

#Region " Apply Initial Permissions "

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .GridTab.ControlPermissions.ApplyPermissionType()

      .CalendarYearFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .TaxContactUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AdminUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .FilterEngagementLetterStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region " Show Screen "

  Public Overrides Sub ShowScreen()
    Me.Fields.Tabs.SuspendDrawing()

    WFSV.IsSuppressEvents = True

    ' Cached filter and grid items are set to Nothing before the Refresh below, so no item from an
    ' earlier showing is left in place.
    FILTER_PANEL_DATA.CalendarYear_CACHEITEM = Nothing
    FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AdminUID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.FilterEngagementLetterStatusID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing

    Me.Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False

    Refresh()

    ' Set only after Refresh, so that first Refresh still sees False: it reloads the filters and,
    ' when a visible filter spawn value was passed, sets IsFilterButtonClicked.
    Me.IsInitialised = True
  End Sub

#End Region

#Region " Refresh "

  Public Overrides Sub Refresh()
    Try
      Me.Fields.Tabs.SuspendDrawing()

      ' Filters are reloaded unless all three conditions hold: the screen is initialised, the
      ' binder is not dirty and the filter panel data validates against Fields. For example, a
      ' later Refresh with a clean binder and valid filters skips the reload.
      If Me.IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Fields) Then
      Else
        Me._dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters hide the content and select the default tab. Otherwise visibility follows
      ' IsFilterButtonClicked, which a visible filter spawn value forces to True on the first
      ' pass.
      If Me._dataBinder.Filters_IsValid = False Then
        Me.IsContentShowing = False
        Me.Fields.Tabs.SelectDefaultTab(False)
      Else
        If Me.IsInitialised = False Then
          If Me.SpawnParameters.HasVisibleFilterSpawnCallValue = True Then
            Me.IsFilterButtonClicked = True
          End If
        End If
        Me.IsContentShowing = IsFilterButtonClicked
      End If
      Me.SetContentPanelVisibility(Me.IsContentShowing)

      ' Only the grid tab loads data, and only while content is showing. An abort during that load
      ' exits at once, skipping the focus, menu and filter panel steps and ResumeDrawing, though
      ' Finally still runs.
      Select Case Me.Fields.Tabs.SelectedTab
        Case TAB_GRID
          If Me.IsContentShowing() Then Me._businessLogic.RefreshGrids_GridTab()
          If Me.IsAbortAndClose Then Exit Sub
      End Select

      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
      Me.SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      ' The filter panel collapses only when content is showing and auto-collapse is on; in every
      ' other case it is expanded.
      If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        App.MainForm.CollapseFilterPanel(Me.IsContentShowing())
      Else
        App.MainForm.ExpandFilterPanel(Me.IsContentShowing())
      End If

      Me.Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, the critical-error handler runs here only when IsNotValidation also
      ' holds.
      If IsAbortAndClose AndAlso Me.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

#End Region

#Region " Get Screen View "

  Public Overrides Function GetScreenView() As LayoutPanel
    Return Me._view.CreateScreen
  End Function

#End Region

#Region " Key Down "

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub

#End Region

#Region "Create Screen Includes"

#Region " Select Next "

  Public Overrides Sub SelectNext()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
      Me.Fields.Tabs.SelectNext()
    End If
  End Sub

#End Region

#Region " Select Previous "

  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
      Me.Fields.Tabs.SelectPrevious()
    End If
  End Sub

#End Region

#Region " Select Initial Control "

  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub

#End Region

#Region " Next Control "

  ''' <summary>
  ''' Walks the content panel's control order recursively and skips controls whose TabStop is False.
  ''' currentIndex counts the steps, and once it passes limit (default 50) the result is Nothing.
  ''' For example, three non-tab-stop controls followed by a tab stop return that fourth control
  ''' after four steps.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1

    If currentIndex > limit Then
      Return Nothing
    End If

    Dim candidate As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If candidate IsNot Nothing AndAlso Not candidate.TabStop Then
      Return GetNextControl(candidate, isForward, currentIndex, limit)
    Else
      Return candidate
    End If
  End Function

#End Region

#Region " Select Next Control "

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Limits the move to tab stops, includes nested containers and wraps, so moving past the last
    ' control reaches the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region

#Region " Select First Filter "

  Friend Sub SelectFirstFilter()
    ' Focuses the first tab-stop control after the collapse button in the expanded filter panel;
    ' SelectInitialControl uses it when no InitialControl is set.
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

#End Region

#Region " Set Content Panel Visibility "

  ''' <summary>
  ''' The collapse button's modal permission follows content visibility: Modify when the content is
  ''' shown, AccessDenied when it is hidden. Nothing changes if the dock has no content panel.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(isVisible As Boolean)
    With Me.Fields
      Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If contentPanel IsNot Nothing Then
        contentPanel.Visible = isVisible

        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If
      End If
    End With
  End Sub

#End Region

#End Region

#Region " Attributes "

  ''' <summary>
  ''' The content panel, found by id; GetNextControl, SelectNextControl and IsCancelButtonActive all
  ''' work through it.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields() As Fields
    Get
      Return CType(Me._fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' True only when the content panel's active control is named "CancelButton".
      Return (Me.Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

  Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
      Return Me._customMethods
    End Get
  End Property

#End Region

End Class

End Namespace
