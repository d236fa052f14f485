' Runs the daily exchange rate import screen. Initialise first checks the Admin permission. It
' then creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers
' once each, and each one reaches the others through this configuration. ShowScreen clears both
' import grids, calls Refresh, sets the controls' initial values and only then marks the screen
' initialised. Refresh rebinds the controls and runs the post-initialise hook on its first pass,
' reloads the grid of the selected tab, and then runs the post-refresh hook and recomputes state.
' In both Initialise and Refresh, a failure becomes an abort-and-close that is reported to the
' main form as a critical error.
Namespace ExchangeRateDateImport.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Members"

        ''' <summary>
        ''' Each helper field is filled only while it is Nothing, so a repeated Initialise keeps the
        ''' existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Holds the result of the last CustomMethods hook, and Refresh overwrites it with the
        ''' PostInitialise and PostRefresh results.
        ''' </summary>
        Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

#End Region

#Region "Properties"

        ''' <summary>
        ''' Looks up the content panel again on every read. Because it is typed Object, calls such
        ''' as ActiveControl, GetNextControl and SelectNextControl are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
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
                Return Me._fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control in the content panel has the literal name
        ''' CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

#End Region

#Region "Initialisation related"


        Public Overrides Sub Initialise(ByVal screenSpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = screenSpawnParameters

            ' Cleared so that the next Refresh takes its first-pass path: it rebinds every control
            ' and runs PostInitialise. ShowScreen sets the flag back to True.
            Me.IsInitialised = False
            ' Clears any earlier abort, so the Finally check below reflects only this call.
            Me.ClearAbortAndClose()

            Me.ScreenName = "ExchangeRateDateImport.Details"
            Me.ScreenTitle = "Daily Exchange Rates Import"

            'If the user has a security group that has been denied access to any data object
            'on the screens that are grouped under that data object header OR are explicitly specified, then
            'redirect the user to the AccessDeniedScreen.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Exit Sub here comes before the Try block, so no helpers are built and the
                ' Finally critical-error report is skipped.
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Admin"), "You do not have permission to access to this screen")
                Exit Sub
            End If


            Try


                ' Fields comes first because the tab selection below and the Controller's handler
                ' wiring both read from it.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)

                If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)

                'Create our objects if they don't already exist
                If Me._dataBinder Is Nothing Then
                    Me._dataBinder = New DataBinder(Me)
                End If

                If Me._businessLogic Is Nothing Then
                    Me._businessLogic = New BusinessLogic(Me)
                End If
                ' Controller must be built after Fields and BusinessLogic because its constructor
                ' attaches handlers from both. Built earlier, it would read Nothing.
                If Me._controller Is Nothing Then
                    Me._controller = New Controller(Me)
                End If
                If Me._view Is Nothing Then
                    Me._view = New View(Me)
                End If

                ' Runs only after every helper exists.
                Me._customMethods.Initialise()

                ' Picks a starting tab, because Refresh later loads the grid by matching the
                ' selected tab's name.
                Me.Fields.Tabs.SelectDefaultTab(True)

                Me._view.Initialise()

                ' Return still passes through Finally, which acts only if an abort was set.
                Return

            Catch sde As Common.Structures.ScreenDataException
                ' ScreenDataException supplies its own parameter text and user message, which are
                ' passed on instead of using the generic handling below.
                SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                SetAbortAndClose(ex)
                Exit Sub

            Finally
                ' Reached on every path through the Try, so an abort set by either catch reaches
                ' the main form.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the permission type of each of the five buttons and two tabs. A newly secured
        ''' control has to be added here as well.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields

                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                .ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ApplyPermissionType()
                .ViewExchangeRateDateButton.ControlPermissions.ApplyPermissionType()
                .ExchangeRateDate_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .ExchangeRateDate_InvalidImportTab.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
        Public Overrides Sub ShowScreen()

            ' Refresh suspends drawing again and resumes it at its end, so the cleared grids and
            ' the reloaded data show in a single repaint.
            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed only while the grids are cleared, and suppression is turned
            ' off again before Refresh reloads them.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Dropping the cached item before Clear means the next refresh cannot reuse the rows
            ' of a previous import.
            ExchangeRateDate_ValidImportGrid_DATA.CacheItem = Nothing
            Me.Fields.ExchangeRateDate_ValidImportGrid.Clear()

            ExchangeRateDate_InvalidImportGrid_DATA.CacheItem = Nothing
            Me.Fields.ExchangeRateDate_InvalidImportGrid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Refresh()

            ' IsInitialised becomes True only after Refresh has finished, so that Refresh ran its
            ' first-pass branch.
            Me.DataBinder.SetControlInitialValues()

            Me.IsInitialised = True
        End Sub

#End Region

#Region "Refresh and load"

        Public Overrides Sub Refresh()
            Try

                Me.Fields.Tabs.SuspendDrawing()
                ' Controls are rebound on the first pass, and after that only when the binder
                ' reports being dirty.
                If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty Then
                    Me._dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' PostInitialise runs only before ShowScreen has set IsInitialised. A validation
                ' message is shown and the screen closes. Any other message is thrown as a
                ' ScreenDataException and caught below.
                If Not Me.IsInitialised Then

                    Me.CustomMethodResult = Me._customMethods.PostInitialise()
                    If Me.CustomMethodResult.HasMessage Then
                        If Me.CustomMethodResult.IsValidation Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
                            Me.ValidateAndClose()
                            ' Returning here skips the grid load and the post-refresh steps.
                            Return
                        Else
                            Throw New TELRAREL.Common.Structures.ScreenDataException(Me.CustomMethodResult)
                        End If
                    End If

                End If


                ' Only the selected tab's grid is reloaded. A tab name that matches neither case
                ' loads nothing but still goes on to the post-refresh steps.
                Select Case Me.Fields.Tabs.SelectedTab


                    Case "ExchangeRateDate_ValidImport"


                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_ExchangeRateDate_ValidImportTab(Nothing, Nothing)


                        ' Stops if loading the grid set an abort, and leaves the Finally block to
                        ' decide whether to report it.
                        If Me.IsAbortAndClose Then
                            Exit Sub
                        End If


                    Case "ExchangeRateDate_InvalidImport"


                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_ExchangeRateDate_InvalidImportTab(Nothing, Nothing)


                        If Me.IsAbortAndClose Then
                            Exit Sub
                        End If

                End Select


                ' Unlike PostInitialise, a plain message here is only shown through UserMessage,
                ' and the refresh carries on.
                Me.CustomMethodResult = Me._customMethods.PostRefresh()
                If Me.CustomMethodResult.IsScreenDataException Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(Me.CustomMethodResult)
                ElseIf Me.CustomMethodResult.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage, False)
                End If


                ' State is recomputed after the grids are loaded, so it runs against the rows now
                ' shown.
                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                ' Menu items are refreshed only when Common.Helpers.RENNONOR.IsRefreshMenuCount is
                ' True.
                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                Me.Fields.Tabs.ResumeDrawing()

                Return
            Catch sde As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                Exit Sub

            Catch ex As Exception
                Me.SetAbortAndClose(ex)
                Exit Sub

            Finally
                ' Validation aborts are left out, so a screen closed for a validation message is
                ' not also reported as a critical error.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Depends on the View created in Initialise, so Initialise must run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The guard covers calls made before Initialise has built Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when no initial control has been set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order and recurses past controls whose TabStop is False.
        ''' Each call adds one to currentIndex, so with the default limit of 50, call 51 returns
        ''' Nothing after at most 50 lookups. Nothing is also returned when the panel has no next
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Me.Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return Me.GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Uses the panel's own SelectNextControl with tab stops only, nested controls and
            ' wrap-around all enabled.
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

#End Region

    End Class

End Namespace
