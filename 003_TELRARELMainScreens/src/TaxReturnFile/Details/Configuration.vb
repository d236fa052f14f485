' Sets up and drives the TDO submission files detail screen. Initialise checks the user's "TDO
' Submissions" permission, then creates the collaborators, each given this configuration, runs
' custom setup, selects the default tab and initialises the view. ShowScreen clears cached screen
' data and the grid, then calls Refresh. Refresh rebinds controls when needed, refreshes the Main
' tab, subtitle, state and tab counts. Failures in either path are recorded with SetAbortAndClose
' and reported through MainForm.ScreenCriticalError.
Namespace TaxReturnFile.Details

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		' Configuration Session variables
		Private _view As View
		''' <summary>
		''' Each collaborator is created only while its field is Nothing, so a repeated Initialise
		''' keeps the existing instances.
		''' </summary>
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

    ' SpawnParameters and Result
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' Looks the content panel up by id on every read; typed as Object, so calls made on it are
    ''' resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    Friend Overloads ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' DirectCast throws if the caller passes a parameter object of another type.
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      ' Left False so the first Refresh from ShowScreen rebinds controls and sets up drag and
      ' drop.
      IsInitialised = False

      ' Load Configuration Classes
      ClearAbortAndClose()
      Me.ScreenName = "TaxReturnFile.Details"
      Me.ScreenTitle = "TDO Submission Files"

      ' User Permission Security Check
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        ' Exits before the Try, so no collaborator is created and the Finally below does not run
        ' for this path.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Initialise Classes
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Run custom configuration setup
        _customMethods.Initialise()

        ' Initialise Tabs
        Fields.Tabs.SelectDefaultTab(True)

        ' Setup Other Events and Local Variables
        _view.Initialise()

      Catch SDE As TELRAREL.Common.Structures.ScreenDataException
        ' Passing the parameter text and user message keeps the screen-specific detail that a
        ' plain exception lacks.
        SetAbortAndClose(CType(SDE, Exception), SDE.Message, SDE.ParameterText, SDE.UserErrorMessage)


      Catch ex As Exception
        SetAbortAndClose(ex)


      Finally
        ' Runs after either catch or normal completion, so any abort recorded during setup is
        ' reported once here.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

    ''' <summary>
    ''' Applies each listed control's own permission type; TaxReturnFileGrid is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .FileListBox.ControlPermissions.ApplyPermissionType()
        .FileListBox_Label.ControlPermissions.ApplyPermissionType()
        .FileSubTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .FileSubTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .DownloadAllButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

		End Sub

    Public Overrides Sub ShowScreen()

      ' Hide tabs loading
      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed while cached items and the grid are cleared, so clearing fires no
      ' handlers; the flag is restored before Refresh so binding events run normally.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.FileSubTypeIDComboBox_CACHEITEM = Nothing
      TaxReturnFileGrid_DATA.CacheItem = Nothing
      Fields.TaxReturnFileGrid.Clear()
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' Runs while IsInitialised is still False, so controls are rebound and drag and drop is set
      ' up.
      Refresh()

      ' Set the initial control values
      DataBinder.SetControlInitialValues()
      ' Set last, so later Refresh calls rebind only when the binder is dirty or SCREENDATA is
      ' invalid.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        ' Hide tabs loading
        Fields.Tabs.SuspendDrawing()

        ' Example: after ShowScreen, with IsInitialised True, IsDirty False and IsValid True,
        ' rebinding is skipped.
        If IsInitialised = False OrElse DataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
          DataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If IsInitialised = False Then
          BusinessLogic.InitialiseDragDrop()
        End If

        ' Only the "Main" tab has grid and permission refreshing; any other tab name skips both.
        Select Case Fields.Tabs.SelectedTab
          Case "Main"
            If IsContentShowing Then BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            ' Leaving here skips ResumeDrawing and the later steps; the Finally still reports the
            ' abort.
            If IsAbortAndClose Then Exit Sub

            BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.CLICK, Nothing)
        End Select

        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
        BusinessLogic.RefreshState()

        SelectInitialControl()

        ' Apply number of record count to tabs
        BusinessLogic.ApplyTabCount()

        ' Menu counts are refreshed only when that shared helper flag is set.
        If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Show all tabs loaded
        Fields.Tabs.ResumeDrawing()

      Catch SDE As TELRAREL.Common.Structures.ScreenDataException
        SetAbortAndClose(CType(SDE, Exception), SDE.Message, SDE.ParameterText, SDE.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Only when an abort was recorded and IsNotValidation holds, the dirty flag is cleared and
        ' permissions reapplied before the error is reported.
        If IsAbortAndClose AndAlso IsNotValidation Then
          DataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.CLICK, Nothing)
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      ' Relies on Initialise having created _view.
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' The guard lets tab navigation do nothing when Initialise stopped before Fields was set.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls whose TabStop is False by recursing from each one found; currentIndex counts
    ''' the steps, so with the default limit of 50 the 51st call returns Nothing. Also returns
    ''' Nothing when the panel has no further control, since it does not wrap.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean,
                             Optional ByVal currentIndex As Integer = 0,
                             Optional ByVal limit As Integer = 50) As Control

      ' this makes sure we don't go around in circles
      ' probably don't need it but just in case
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If (nextControl IsNot Nothing AndAlso Not nextControl.TabStop) Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
		End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this moves focus and wraps past the last tab stop.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the panel itself gives focus to its first tab-stop child.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			' A focused NonMaskedTextBox has its selection reset after receiving focus.
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

	End Class

End Namespace
