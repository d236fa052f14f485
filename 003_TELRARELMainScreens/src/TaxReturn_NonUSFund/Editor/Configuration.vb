Imports TELRAREL.Common
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_NonUSFund.Editor

    ''' <summary>
    ''' Owns the screen's parts (fields, binder, logic, controller, view) and drives initialise,
    ''' show and refresh.
    ''' </summary>
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#Region "Properties"

        ''' <summary>
        ''' This runs from both Initialise and Refresh entry points, so it clears the initialised
        ''' flag and any earlier abort first.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' Allows direct access to Spawn Parameters use 
            Me.SpawnParameters = spawnParams

            ' Initialisation (from Initialise and Refresh Entry Points)
            Me.IsInitialised = False
            ClearAbortAndClose()

            ' Form Definitions
            DialogWidth = 620
            DialogHeight = 371

            ' Identification
            ScreenName = "TaxReturn_NonUSFund.Editor"
            ScreenTitle = "Non-US Funds, ETFs, Unit Trusts"

            ' Initial Permissions Check, If Denied then Set Abort and Exit
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
                ' The permission check comes before any screen object is created. On denial the
                ' method exits with them left unset.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                             "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            ' Instantiate Screen Objects
            Try
                ' Each part is created only when missing, so repeated Initialise calls reuse the
                ' existing instances.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(CType(Me, RalnoRo.WinForms.Base.Configuration))
            End Try

        End Sub

        ''' <summary>
        ''' Labels are applied only here. RefreshState never touches them, so their permissions stay
        ''' fixed for the screen's life.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                ' Apply Initial Permissions which cannot be changed by about BL State change (Manual, Refresh and Record-Change):
                .NonUSFundNotesTextBox.ControlPermissions.ApplyPermissionType()
                .NonUSFundNotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NonUSFundYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSFundYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while the lookup caches are cleared. Otherwise the combo's change
        ''' handler would mark the screen dirty and wipe the notes.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' Initialise the form form SPgeneric
            ' Suppress Total update and Dirty-set via SelectedItemChanged events
            WFSV.IsSuppressEvents = True

            ' Delete Lookups Cache (not data cache), Special case for Editors, always wants to refresh lookups
            SCREENDATA.CacheItem = Nothing
            ' Delete all lookup cache items which may be different each time editor spawned by user action
            SCREENDATA.NonUSFundYNAnswerIDComboBox_CACHEITEM = Nothing

            ' This must be back on before Refresh so later user changes raise their handlers.
            WFSV.IsSuppressEvents = False

            ' Show the screen by controlled refreshing SPgeneric and Child screen specifics Lookups and Contols
            Refresh()

            ' Top Form specific Post Data Refresh not related to controls
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Assign (capture) initial control values to be checked for changes to set IsDirty at the same time as an actual change event
            DataBinder.SetControlInitialValues()

            ' Set IsInitialised
            IsInitialised = True

        End Sub

        ''' <summary>
        ''' Controls reload when the screen is not yet initialised, has pending edits, or holds
        ''' invalid cached data. Otherwise current values are kept.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                ' Purpose:  Form Initialisation, Top Port Data Refresh not related to controls, Refresh Children data and
                '           controls, Controls State and Permissions refresh

                ' Reset all control Data Bindings and refresh values for:
                '   Initialise only  (changed by user - specific to this screen)
                '   Screen State Only (changed by Screen Business Logic based on pre-set criteria)
                ' Reload Cache Data for Parameters (may have changed). Ensure use of Spawn Parameters (here -not DataBinder AllParameters)

                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
                ' Button permissions are set from the dirty flag before RefreshState applies the
                ' state locks on top.
                IsContentShowing = True

                ' Check Control Permissions - Manual and Refresh but not RowData changed.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Programmatic)
                ' Change Control Permissions - Manual
                ' Reset and Set HasInitialised was within Child Permission level state change, Cannot be moved 
                _businessLogic.RefreshState()
                ' Validate, Determine and Set FocusControl or default to first control
                SelectInitialControl()
                ' Refresh Tab Titles (for settings with MDI Tab Panel)
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                'Catches Validation (do not show), continue with IsAbortAndClose for other components.
                If IsAbortAndClose AndAlso IsNotValidation Then Main.MainForm.ScreenCriticalError(CType(Me, RalnoRo.WinForms.Base.Configuration))
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

#End Region

#Region "Methods"
#End Region

#Region "Properties Extended"
        ''' <summary>
        ''' Typed as Object, so calls through it bind at run time against the dialog form.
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
                Return DirectCast(Me._fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' Only the active control's name is compared, so any control named "CancelButton" counts.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' If DataGrid active has focus, Allows Datagrid behavior and allow Click of CancelButton
                ' If focus is anywhere else, prevents Datagrid behaviours and also allow Cancel
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ''' <summary>
        ''' The recursion depth is capped by limit. The default of 50 allows at most 50 calls, and
        ''' the 51st returns Nothing, so a ring of non-tab-stop controls cannot loop forever.
        ''' </summary>
        Friend Overloads Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex = currentIndex + 1
            ' Becomes Infinite
            If currentIndex > limit Then Return Nothing

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, True, currentIndex, limit)
            Return ctl
        End Function

        Friend Overloads Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Syntax overload of base (NewLateBinding does not allow direct)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Overloads Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control, wrapping and
            ' including nested containers.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub
#End Region

    End Class

End Namespace
