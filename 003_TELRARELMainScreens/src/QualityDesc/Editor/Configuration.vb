' Drives the editor dialog for one QA expectation description record, with a matching permission
' check before any work. Initialise creates Fields, DataBinder, BusinessLogic, Controller and
' View, passing each this object, so they share state and screen flags through it. ShowScreen
' clears the SCREENDATA cache items and calls Refresh while IsInitialised is still False, which
' forces a full reload through DataBinder.RefreshControls. It then marks the screen initialised,
' so later Refresh calls reload only when the binder is dirty or SCREENDATA is invalid. Any
' failure goes through SetAbortAndClose and, where the conditions hold,
' MainForm.ScreenCriticalError.
Imports TELRAREL.Common.DAL

Namespace QualityDesc.Editor

    Partial Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Component objects are built only once, in Initialise, and each keeps a back reference to
        ''' this configuration.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters() As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Returns DialogForm typed as Object, so calls made through Screen, such as ActiveControl
        ''' and GetNextControl, are late-bound and resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only while the focused control's Name is exactly "CancelButton"; the match is by
        ''' name, not by the control's type.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Resetting the flag makes the next Refresh treat the screen as new, so
            ' RefreshControls clears the controls and takes the record ID from SpawnParameters
            ' again.
            IsInitialised = False

            ' Clears any earlier abort state, so an abort recorded by a previous run does not
            ' trigger the critical-error report in the Finally block below.
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 690
            ScreenName = "QualityDesc.Editor"
            ScreenTitle = "QA Expectation Description"

            'Gant# 306
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("QA Descriptions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "QA Descriptions"), "You do not have permission to access to this screen", "Initialise")
                Return
            End If
            'Gant# 306

            Try
                ' Each component is created only when it is Nothing, so calling Initialise again
                ' reuses the existing instances; Fields comes first and View last.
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

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException also passes its parameter text and user-facing message;
                ' any other exception is passed alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, and also when nothing was thrown but the abort flag is
                ' set.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the stored permission type to every editable control and its label, then to the
        ''' Save and Delete buttons.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .CommsQualityDescTextBox.ControlPermissions.ApplyPermissionType()
                .CommsQualityDescTextBox_Label.ControlPermissions.ApplyPermissionType()

                .JobTitleGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                .JobTitleGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .PaperQualityDescTextBox.ControlPermissions.ApplyPermissionType()
                .PaperQualityDescTextBox_Label.ControlPermissions.ApplyPermissionType()

                .TeamRoleIDComboBox.ControlPermissions.ApplyPermissionType()
                .TeamRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .WorkQualityDescTextBox.ControlPermissions.ApplyPermissionType()
                .WorkQualityDescTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Suppresses control events while the cached record and lookup lists are cleared, then
            ' lifts suppression before Refresh; RefreshControls sets and clears the flag itself.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.JobTitleGroupIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TeamRoleIDComboBox_CACHEITEM = Nothing

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this Refresh always performs a full reload.
            ' Setting it True only afterwards means later Refresh calls skip the reload unless it
            ' is needed.
            Refresh()

            ' Makes Enter in the dialog press the Save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Example: after the first showing, with IsDirty False and valid SCREENDATA, the
                ' condition is False and only permissions, state and focus are refreshed.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse (SCREENDATA.IsValid() = False) Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Default, Nothing)
                _businessLogic.RefreshState()

                SelectInitialControl()

                If Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a critical error is reported here only when IsNotValidation
                ' is also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Builds the layout panel from the View created in Initialise, so Initialise must have
        ''' completed first.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Focuses the preset InitialControl when one exists; otherwise it falls back to the first
        ''' tab stop on the dialog.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Recursively steps past controls whose TabStop is False. currentIndex counts the lookups,
        ''' and once it exceeds limit the method returns Nothing. With the defaults, at most 50
        ''' lookups are made: the first call raises the count to 1 and the fifty-first attempt
        ''' returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0,
                                           Optional ByVal limit As Integer = 50) As Control
            Dim res As Control
            currentIndex += 1

            If currentIndex > limit Then
                res = Nothing
            Else
                res = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

                If res IsNot Nothing AndAlso res.TabStop = False Then
                    res = GetNextControl(currentControl:=res, isForward:=True, currentIndex:=currentIndex, limit:=limit)
                End If
            End If

            Return res

        End Function

        ''' <summary>
        ''' Moves focus among tab-stop controls, including nested ones, and wraps around at either
        ''' end.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself selects its first tab stop. If that is a
            ' NonMaskedTextBox, its selection is reset afterwards.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
