' Holds the state of the gift editor screen and runs its lifecycle. Configuration builds the
' screen's helper objects once in Initialise, after a permission check. ShowScreen then clears
' cached combo items and refreshes. Refresh rebinds controls, runs PostInitialise the first time,
' and updates permissions, subtitle, state and focus. Any failure during setup or refresh is
' recorded through SetAbortAndClose and reported as a critical screen error. State is a separate
' read-only set of five flags that is fixed when it is constructed.
Namespace TaxGift_FromCorp.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Vars "

        ''' <summary>
        ''' Each helper is created at most once, the first time Initialise finds it unset, and is
        ''' then reused if Initialise runs again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Private _SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Set by Refresh from the first PostInitialise call, and read right away to decide whether
        ''' to show a message or abort.
        ''' </summary>
        Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        Private _IsCloseOnSave As Boolean
        Private _IsResetOnSave As Boolean

#End Region 'End Private Vars 

#Region " Constructors "

        ''' <summary>
        ''' Defaults to closing the screen after a save and not resetting it; both flags can be
        ''' changed later through the Friend properties.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#End Region

#Region " Public Properties "

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

#End Region

#Region " Friend Properties "

        ''' <summary>
        ''' Declared without a type, so it is Object and every member called through it, such as
        ''' ActiveControl or GetNextControl, is resolved at run time against DialogForm.
        ''' </summary>
        Friend ReadOnly Property Screen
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' Matches by control name only, so it is True just when the focused control's Name is the
        ''' text CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region 'End Friend Properties

#Region " Friend Properties "

        Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property


        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

#End Region 'End Friend Properties 

#Region " Subroutines & Functions "

        ''' <summary>
        ''' Stores the spawn parameters and clears both the initialised flag and any abort state
        ''' left from an earlier run before the new setup starts, so a stale abort cannot trigger
        ''' the Finally report below.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 487
            Me.ScreenName = "TaxGift_FromCorp.Editor"
            Me.ScreenTitle = "Gift From Foreign Entity"

            ' Only a permission type of None is refused. The sub exits before any helper is
            ' created, so nothing else on the screen is set up for a denied user.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.None Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' The order matters: Fields and BusinessLogic must exist before the Controller
                ' wires events between them, and the View comes last. The Nothing checks keep a
                ' repeat Initialise from re-adding the Controller's handlers.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Runs only after every helper exists, so custom setup can reach any of them
                ' through this Configuration.
                _customMethods.Initialise()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Runs after success or either Catch, and reports a critical error only when one
                ' of the Catch blocks set the abort flag.
                If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies permissions to each of the eight data controls and its label, then to the Save
        ''' and Delete buttons; the Cancel button is not in the list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            'Apply permission types to ALL controls RalnoRo.WinForms.Constants.PermissionType
            With Fields()
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftAmtTextBox.ControlPermissions.ApplyPermissionType()
                .GiftAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftCorpTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .GiftCorpTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftDateDatePicker.ControlPermissions.ApplyPermissionType()
                .GiftDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .GiftDescTextBox.ControlPermissions.ApplyPermissionType()
                .GiftDescTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftReasonTextTextBox.ControlPermissions.ApplyPermissionType()
                .GiftReasonTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftToFromTextTextBox.ControlPermissions.ApplyPermissionType()
                .GiftToFromTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' ShowScreen() is called when the controls on the screen can be displayed by setting visible = true
        '''     The default functional is to set the IsInitialised flag
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ShowScreen()
            ' The record's cached item and the cached items of the three combo boxes are cleared
            ' while WFSV.IsSuppressEvents is on. The flag is turned off again before Refresh, so
            ' Refresh runs with events enabled.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
            SCREENDATA.GiftCorpTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so this Refresh always rebinds every control and
            ' runs PostInitialise. IsInitialised becomes True only at the end of ShowScreen.
            Refresh()

            'Set buttons on bottom of screen
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Set values for newly added data
            DataBinder.SetControlInitialValues()

            'Finished with the initialisation 
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try

                ' Controls are rebound on the first refresh, when the binder holds unsaved
                ' changes, or when SCREENDATA fails validation. For example, a later refresh of a
                ' clean, valid record skips rebinding and only updates permissions, subtitle,
                ' state and focus.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                If Not IsInitialised Then
                    ' If PostInitialise returns a validation message, the user sees it and the
                    ' screen is validated and closed before permissions are applied. Any other
                    ' message is thrown as a ScreenDataException, which the Catch below turns into
                    ' an abort. With no message, the refresh goes on.
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New TELRAREL.Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Permissions are refreshed before the subtitle, business state and focus, so the
                ' initial control is chosen after enablement is final.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    TELRAREL.Main.MainForm.RefreshMenuItems()
                End If
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, an abort is reported only when IsNotValidation also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then Main.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Relies on _view, which exists only after Initialise got past the permission check.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Finds the next control in tab order, skipping any control whose TabStop is False by
        ''' calling itself again. The counter starts at 1 on the first call, so with the default
        ''' limit of 50, a run of 50 controls without a tab stop makes the 51st call return Nothing.
        ''' Nothing is also returned when the form has no further control in that direction, since
        ''' this does not wrap.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Unlike GetNextControl, this wraps around and lets WinForms skip controls without a
            ' tab stop, including those nested in containers.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the screen itself and moving forward selects the first tab-stop
            ' control on the form.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' A NonMaskedTextBox reached this way has its selection reset; other control types
            ' keep whatever selection they had.
            If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region 'End Subroutines & Functions    

    End Class

    ''' <summary>
    ''' Immutable: the five flags are set only by the constructor. A default State() has every flag
    ''' False.
    ''' </summary>
    Public Structure State

        Private _Add As Boolean
        Private _Edit As Boolean
        Private _InclSpouse_IsNo As Boolean
        Private _TaxReturnStatusID_IsFinal As Boolean
        Private _VersionNoEquals1 As Boolean

        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property

        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property

        Public ReadOnly Property InclSpouse_IsNo As Boolean
            Get
                Return _InclSpouse_IsNo
            End Get
        End Property

        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
            Get
                Return _TaxReturnStatusID_IsFinal
            End Get
        End Property

        Public ReadOnly Property VersionNoEquals1 As Boolean
            Get
                Return _VersionNoEquals1
            End Get
        End Property

        ''' <summary>
        ''' Every parameter is Boolean, so positional arguments given in the wrong order compile but
        ''' silently swap flags; they must follow the order Add, Edit, InclSpouse_IsNo,
        ''' TaxReturnStatusID_IsFinal, VersionNoEquals1.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
            _Add = Add
            _Edit = Edit
            _InclSpouse_IsNo = InclSpouse_IsNo
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            _VersionNoEquals1 = VersionNoEquals1
        End Sub

    End Structure

End Namespace
