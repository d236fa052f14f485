' Sets up and drives the help-text editor dialog, sharing this object with the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View helpers that it builds once and
' hands `Me` to. Initialise checks the user's permission, builds the helpers in dependency order
' and runs CustomMethods.Initialise. ShowScreen then clears the cached row and calls Refresh,
' which reloads the controls through DataBinder when needed and refreshes permissions, subtitle,
' state and focus. Errors in Initialise and Refresh are turned into an abort through
' SetAbortAndClose, and MainForm.ScreenCriticalError is raised from the Finally block.
Namespace HelpText.Editor

    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"

        ''' <summary>
        ''' Helpers created lazily in Initialise and kept across later Initialise calls, since each
        ''' is built only while it is Nothing.
        ''' </summary>
        Private _view           As View
        Private _dataBinder     As DataBinder
        Private _businessLogic  As BusinessLogic
        Private _controller     As Controller
        Private _customMethods  As CustomMethods

        ''' <summary>
        ''' Replaced on every Initialise; DataBinder reads HelpTextID, CaptionID, ColumnFullName,
        ''' ColumnName and IsActive from it on first open.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As Common.Structures.ICustomMethodResult

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As Common.Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed As Object, so calls made through Screen, such as ActiveControl and GetNextControl,
        ''' are resolved late at run time against the dialog form.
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

        ''' <summary>
        ''' Casts the inherited _fields, which Initialise fills with a Fields instance; before that
        ''' it yields Nothing.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "Methods - Public - Sub New"

#End Region

#Region "Methods - Public - Properties - Inherited"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Cleared so that the following Refresh reloads the controls, and RefreshControls
            ' resets them and applies the spawn values again.
            IsInitialised = False

            ClearAbortAndClose() ' Reset AbortAndClose in case of a previous Initialise/ApplyInitialPermissions/Refresh error - otherwise it will (probably) abort the spawn sequence...

            DialogWidth  = 620
            DialogHeight = 671

            ScreenName  = "HelpText.Editor"
            ScreenTitle = "Help Text"

            ' The permission check runs before any helper is built, so an AccessDenied user
            ' returns here with none of them created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Version and Captions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied(
                    String.Format("User has Access Denied permission for {0} Security Group", "TDO Version and Captions"),
                    "You do not have permission to access to this screen",
                    "Initialise"
                )
                Return
            End If

            Try

                ' Each helper is built only when missing, so a repeated Initialise reuses them; in
                ' particular Controller is not rebuilt, which would attach its event handlers a
                ' second time.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Must come after Fields and BusinessLogic, because Controller's constructor
                ' attaches handlers from Fields controls to BusinessLogic methods.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Runs last so that CustomMethods can rely on every other helper already existing.
                _customMethods.Initialise()

            Catch ex As Common.Structures.ScreenDataException

                ' ScreenDataException carries its own parameter text and user message; any other
                ' exception is passed on alone at 141.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' Because ClearAbortAndClose ran at the top, this reacts only to an abort raised
                ' during this Initialise.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Applies each permission type to every editable control, its label and the action
        ''' buttons; the cancel button wired in Controller is not in this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ColumnNameTextBox.ControlPermissions.ApplyPermissionType()
                .ColumnNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HelpTextTextBox.ControlPermissions.ApplyPermissionType()
                .HelpTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .VideoURLTextBox.ControlPermissions.ApplyPermissionType()
                .VideoURLTextBox_Label.ControlPermissions.ApplyPermissionType()
                .FileRefFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .FileRefFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddDBCaptionKeywordButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewFileRefIDButton.ControlPermissions.ApplyPermissionType()
                .Main_SelectFileButton.ControlPermissions.ApplyPermissionType()
                .Main_ClearFileButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The cached row is cleared with events suppressed, then Refresh runs while
            ' IsInitialised is still False after Initialise, so the controls are reloaded from
            ' scratch.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Refresh()

            ' Makes Enter in the dialog click the save button, as Form.AcceptButton does in
            ' WinForms.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            _dataBinder.SetControlInitialValues()

            ' Set only after the first Refresh; from now on Refresh reloads only when dirty or
            ' invalid, and RefreshControls no longer resets fields or reapplies spawn values.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' For example, a second Refresh with IsInitialised True, IsDirty False and valid
                ' SCREENDATA skips the reload and only recomputes permissions, subtitle, state and
                ' focus.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions()

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState(Nothing)

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As Common.Structures.ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' Unlike Initialise, the critical error is raised only when IsNotValidation also
                ' holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' _View and _view are the same field, because Visual Basic names are case-insensitive.
            Return _View.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Focuses InitialControl when one is set; otherwise SelectFirstControl picks the first
            ' tab-stop control.
            If InitialControl IsNot Nothing Then

                InitialControl.Focus()
                InitialControl.Select()

            Else

                SelectFirstControl()

            End If

        End Sub

        ' Mods to determine the next or previous control as it was flaky when the control was a RepeatedButton type or had Enabled = False...

        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            ' currentIndex counts the recursion depth: the first call moves it from 0 to 1, and
            ' with the default limit of 50 the 51st nested call returns Nothing instead of
            ' looping.
            currentIndex += 1

            If currentIndex > limit Then

                Return Nothing

            End If

            ' Form.GetNextControl returns the next control in tab order, or Nothing at the end.
            Dim target As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' To get around the TabStop issue (not TabStop by default for the Data Flex) we call again from the next control...

            If target IsNot Nothing AndAlso Not target.TabStop Then

                ' Skips controls whose TabStop is False by stepping again from them; this inner
                ' step always goes forward, whatever isForward was on the first call.
                Return GetNextControl(currentControl:=target, isForward:=True, currentIndex:=currentIndex, limit:=limit)

            End If

            Return target

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Moves focus over tab-stop controls only, including nested ones, and wraps past the
            ' last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects the first tab-stop control in the whole
            ' screen.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' reset the selection of textboxes when selecting the first control (e.g. initial screen entry)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                ' Resets the text selection in a NonMaskedTextBox that has just received focus.
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

            End If

        End Sub

#End Region

    End Class

End Namespace
