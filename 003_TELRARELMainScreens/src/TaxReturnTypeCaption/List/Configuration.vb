' Sets up and refreshes a list screen that shows captions in a grid, filtered by tax return type,
' question, screen, two check boxes, search text and three status combo boxes. Initialise checks
' the security group permission and then creates the Fields, DataBinder, BusinessLogic, Controller
' and View helpers, each built around this configuration. ShowScreen clears the cached filter data
' and the grid, then calls Refresh. Refresh revalidates the filters, decides whether the content
' panel is shown, reloads the grid tab and expands or collapses the filter panel. Failures in
' either step set the abort-and-close state, which is reported to MainForm as a critical screen
' error. State is a read-only value that records whether the grid has no data.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants

Imports CMC = RalnoRo.WinForms.Controls.Menus

Imports System.Windows.Forms
Imports System.ComponentModel

Namespace TaxReturnTypeCaption.List
Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration
Private _view As View
Private _dataBinder As DataBinder
Private _businessLogic As BusinessLogic
Private _controller As Controller
''' <summary>
''' Decides whether content is shown once the filters are valid. It becomes True when the spawn
''' parameters carry a visible filter value.
''' </summary>
Private _IsFilterButtonClicked As Boolean
Private _SpawnParameters As SpawnParameters

#Region "Initialise, Refresh & Screen View Construction"
Public Sub New()
  IsFilterButtonClicked = False
End Sub
Public Property IsFilterButtonClicked() As Boolean
  Get
    Return _IsFilterButtonClicked
  End Get
  Set(value As Boolean)
    _IsFilterButtonClicked = value
  End Set
End Property
Public Property SpawnParameters() As SpawnParameters
  Get
    Return _SpawnParameters
  End Get
  Set(value As SpawnParameters)
    _SpawnParameters = value
  End Set
End Property
''' <summary>
''' Looks up the content panel by id on every access. IsCancelButtonActive, GetNextControl and
''' SelectNextControl all work against this panel.
''' </summary>
Friend ReadOnly Property Screen
  Get
    Return ScreenWindow.ScreenPanel.
      FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
  End Get
End Property
Friend ReadOnly Property BusinessLogic() As BusinessLogic
  Get
    Return _businessLogic
  End Get
End Property
Friend ReadOnly Property DataBinder() As DataBinder
  Get
    Return _dataBinder
  End Get
End Property
''' <summary>
''' Hides the base member and casts the base _fields to this screen's Fields type, so its
''' screen-specific controls can be reached. It is Nothing until Initialise creates it.
''' </summary>
Friend Shadows ReadOnly Property Fields() As Fields
  Get
    Return CType(_fields, Fields)
  End Get
End Property
Friend ReadOnly Property IsCancelButtonActive() As Boolean
  Get
    Return Screen.ActiveControl.Name = "CancelButton"
  End Get
End Property
Public Overrides Sub Initialise(
    spawnParams As ISpawnParameters)
  Me.SpawnParameters = spawnParams
  ' Resetting this makes the next Refresh reload the main filters and hide content unless a spawn
  ' call value is present.
  IsInitialised = False
  ClearAbortAndClose()
  ScreenName = "TaxReturnTypeCaption.List"
  ScreenTitle = "Web Captions"
  ' The permission check runs before any helper is created. On AccessDenied the method returns
  ' with the fields still unset.
  If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Version and Captions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
    AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Version and Captions"), "You do not have permission to access to this screen", "Initialise")
    Return
  End If

  Try
    ' Each helper is created only when it is missing, so calling Initialise again reuses the
    ' existing instances.
    If _fields Is Nothing Then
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
    Fields.Tabs.SelectDefaultTab(True)
    _view.Initialise()
  Catch ex As ScreenDataException
    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
  Catch ex As Exception
    SetAbortAndClose(ex)
  Finally
    ' Runs after either Catch block, so both kinds of failure reach MainForm.ScreenCriticalError.
    If IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me)
    End If
  End Try
End Sub
Public Overrides Sub ApplyInitialPermissions()
  With Me.Fields
    .ExportReportButton.ControlPermissions.ApplyPermissionType()
    .GridTab.ControlPermissions.ApplyPermissionType()
    .TaxReturnTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    .QuestionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    .ScreenIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    .IsNotMasterCaptionFilterCheckBox.ControlPermissions.ApplyPermissionType()
    .IsNotExtraLabelFilterCheckBox.ControlPermissions.ApplyPermissionType()
    .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
    .CopyQuestionInfoStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    .CCHExportQuestionInfoStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    .CCHImportQuestionInfoStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
  End With
End Sub
Public Overrides Sub ShowScreen()
  ' Drawing is suspended here and again in Refresh, and ResumeDrawing is called only at the end of
  ' Refresh.
  Fields.Tabs.SuspendDrawing()
  ' Events are suppressed while the filter caches and the grid are cleared, so the clearing does
  ' not fire handlers. They are turned back on before Refresh repopulates the screen.
  WFSV.IsSuppressEvents = True
  FILTER_PANEL_DATA.TaxReturnTypeID_CACHEITEM = Nothing
  FILTER_PANEL_DATA.QuestionID_CACHEITEM = Nothing
  FILTER_PANEL_DATA.ScreenID_CACHEITEM = Nothing
  FILTER_PANEL_DATA.CopyQuestionInfoStatusID_CACHEITEM = Nothing
  FILTER_PANEL_DATA.CCHExportQuestionInfoStatusID_CACHEITEM = Nothing
  FILTER_PANEL_DATA.CCHImportQuestionInfoStatusID_CACHEITEM = Nothing
  Grid_DATA.CacheItem = Nothing
  Fields.Grid.Clear()
  WFSV.IsSuppressEvents = False
  Me.Refresh()
  ' Set only after the first Refresh, so that first call runs with IsInitialised False and reloads
  ' the filters.
  IsInitialised = True
End Sub
Public Overrides Sub Refresh()
  Try
    Fields.Tabs.SuspendDrawing()
    ' Filters are reloaded on the first refresh, when the binder is dirty, or when the cached
    ' filter data is no longer valid for the current fields.
    If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
      _dataBinder.RefreshMainFilters()
    End If
    ' Example: opened without spawn values on the first refresh, HasSpawnCallValue is False and
    ' IsInitialised is False, so content is hidden and the default tab is selected. Later, with
    ' valid filters, content shows only if IsFilterButtonClicked is True.
    If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
      IsContentShowing = False
      Fields.Tabs.SelectDefaultTab(False)
    Else
      If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
        Me.IsFilterButtonClicked = True
      End If
      IsContentShowing = Me.IsFilterButtonClicked
    End If
    SetContentPanelVisibility(IsContentShowing)

    ' Only the Grid tab has refresh work, and the grid is reloaded only while content is showing.
    ' Returning on abort skips the remaining steps, but the Finally block still runs.
    Select Case Fields.Tabs.SelectedTab
      Case "Grid"
        If IsContentShowing Then
          _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
        End If
        If IsAbortAndClose Then
          Return
        End If

    End Select
    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
    _businessLogic.RefreshState()
    SelectInitialControl()
    If RENNONOR.IsRefreshMenuCount Then
      MainForm.RefreshMenuItems()
    End If
    ' The filter panel is collapsed only when content is visible and the auto-collapse setting is
    ' on. Otherwise it is expanded.
    If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
    Else
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
    End If
    Fields.Tabs.ResumeDrawing()

  Catch ex As ScreenDataException
    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
  Catch ex As Exception
    SetAbortAndClose(ex)
  Finally
    ' The error is reported only when the screen is aborting and IsNotValidation also holds.
    If IsAbortAndClose AndAlso IsNotValidation Then
      MainForm.ScreenCriticalError(Me)
    End If
  End Try
End Sub
Public Overrides Function GetScreenView() As LayoutPanel
  Return _view.CreateScreen()
End Function
Public Overrides Sub KeyDown(key As KeyEventArgs)
  _businessLogic.KeyDown(key)
End Sub
Public Overrides Sub SelectNext()
  If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
    Fields.Tabs.SelectNext()
  End If
End Sub
Public Overrides Sub SelectPrevious()
  If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
    Fields.Tabs.SelectPrevious()
  End If
End Sub
Public Overrides Sub SelectInitialControl()
  If InitialControl IsNot Nothing Then
    InitialControl.Focus()
    InitialControl.Select()
  Else
    SelectFirstFilter()
  End If
End Sub
''' <summary>
''' Walks the tab order from currentControl, recursing past controls whose TabStop is False, and
''' returns the first tab stop found or Nothing. currentIndex counts the steps: the default 0
''' becomes 1 on the first call, and with the limit of 50 the 51st step returns Nothing.
''' </summary>
Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = Nothing, Optional limit As Integer = 50) As Control
  Dim nextControl As Control
  currentIndex += 1
  If currentIndex > limit Then
    Return Nothing
  Else
    nextControl = Screen.GetNextControl(currentControl, isForward)
    If nextControl IsNot Nothing Then
      If Not nextControl.TabStop Then
        Return GetNextControl(nextControl, True, currentIndex, limit)
      Else
        Return nextControl
      End If
    End If
  End If
  Return Nothing
End Function
Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
  ' Moves only between tab stops, includes nested controls and wraps around at the end.
  Screen.SelectNextControl(currentControl, isForward, True, True, True)
End Sub
Friend Sub SelectFirstFilter()
  ' Starting from the collapse button gives focus to the first selectable control after it in the
  ' expanded filter panel.
  ScreenWindow.ScreenPanel.
    FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
End Sub
''' <summary>
''' The content panel is fetched from ScreenDock. If no panel is found, neither the visibility nor
''' the button permission changes.
''' </summary>
Friend Sub SetContentPanelVisibility(isVisible As Boolean)
  With Fields
    Dim layoutPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
    If layoutPanel IsNot Nothing Then
      layoutPanel.Visible = isVisible
      If isVisible Then
        ' The collapse button gets full access only while content is visible and is denied while
        ' content is hidden.
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
      End If
    End If
  End With
End Sub
#End Region
End Class
''' <summary>
''' Immutable: HasNoGridData can only be set through the constructor.
''' </summary>
Public Structure State
Private _HasNoGridData As Boolean
Public ReadOnly Property HasNoGridData() As Boolean
  Get
    Return _HasNoGridData
  End Get
End Property
Public Sub New(HasNoGridData As Boolean)
  _HasNoGridData = HasNoGridData
End Sub
End Structure

End Namespace
