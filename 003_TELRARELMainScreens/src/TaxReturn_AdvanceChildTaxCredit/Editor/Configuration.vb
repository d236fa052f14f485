' Hosts the Advance Child Tax Credits editor dialog: it sets the dialog's size and titles, checks
' the user's access, then builds the screen's collaborators and drives refresh, focus and keyboard
' handling through them. Initialise creates Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View once each, in an order where later parts read earlier ones through this
' object's properties. ShowScreen clears cached data and the grid, then calls Refresh while
' IsInitialised is still False, so the first refresh always reloads controls. Any exception during
' setup or refresh is turned into an abort-and-close and reported as a critical screen error.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    ''' <summary>
    ''' Immutable set of screen flags; its constructor assigns the auto-property backing fields
    ''' directly because the properties are ReadOnly.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property AdvanceChildTaxCreditYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoTaxAdvanceChildTaxCredit As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VersionNoEquals1 As Boolean

        Sub New(ByVal Add As Boolean, ByVal AdvanceChildTaxCreditYNAnswerID_IsNotYes As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxAdvanceChildTaxCredit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
            MyClass.New()

            Me._Add = Add
            Me._AdvanceChildTaxCreditYNAnswerID_IsNotYes = AdvanceChildTaxCreditYNAnswerID_IsNotYes
            Me._Edit = Edit
            Me._HasNoTaxAdvanceChildTaxCredit = HasNoTaxAdvanceChildTaxCredit
            Me._IsNotValidNationality = IsNotValidNationality
            Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me._VersionNoEquals1 = VersionNoEquals1
        End Sub

    End Structure

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Returned untyped, so the ActiveControl, GetNextControl and SelectNextControl calls below
        ''' are resolved late-bound against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return Me._fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Matches by control name only, so it is True only while the focused control is
                ' named exactly "CancelButton".
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Cleared so that the Refresh called from ShowScreen treats the screen as new and
            ' reloads every control.
            Me.IsInitialised = False

            MyBase.ClearAbortAndClose()

            MyBase.DialogWidth = 338
            MyBase.DialogHeight = 525

            MyBase.ScreenName = "TaxReturn_AdvanceChildTaxCredit.Editor"
            MyBase.ScreenTitle = "Advance Child Tax Credits"

            ' Check if User has Access to the Screen and abort if not 
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Return
            End If

            Try

                ' Each part is created only if missing, so repeated calls reuse the existing
                ' objects. Controller must follow Fields and BusinessLogic, because its
                ' constructor attaches handlers through them.
                If Me._fields Is Nothing Then
                    Me._fields = New Fields(Me)
                End If

                If Me._customMethods Is Nothing Then
                    Me._customMethods = New CustomMethods(Me)
                End If

                If Me._dataBinder Is Nothing Then
                    Me._dataBinder = New DataBinder(Me)
                End If

                If Me._businessLogic Is Nothing Then
                    Me._businessLogic = New BusinessLogic(Me)
                End If

                If Me._controller Is Nothing Then
                    Me._controller = New Controller(Me)
                End If

                If Me._view Is Nothing Then
                    Me._view = New View(Me)
                End If

                Me._customMethods.Initialise()

            Catch ex As Common.Structures.ScreenDataException

                ' Screen data errors carry their own parameter text and user message; any other
                ' exception aborts with no extra text.
                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' Runs after either path, so a failure in any constructor or in
                ' CustomMethods.Initialise reports the screen as critically failed.
                If MyBase.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .AdvanceChildTaxCreditYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Events are suppressed while the cached items and grid are cleared, so change
            ' handlers do not fire on the half-reset state.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM = Nothing

            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            ' Runs before IsInitialised is set True at the end, so this first Refresh takes the
            ' RefreshControls branch.
            Me.Refresh()

            ' Makes Enter on the dialog press the save button.
            CType(MyBase.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            Me.IsCloseOnSave = False
            MyBase.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Controls are reloaded only for a first show, unsaved changes or invalid screen
                ' data; otherwise the bound values are left as they are.
                If Not MyBase.IsInitialised OrElse
                    _dataBinder.IsDirty OrElse
                   (Not SCREENDATA.IsValid) Then

                    Me._dataBinder.RefreshControls()

                End If

                ' Set True just before it is tested, so the main tab grids are refreshed on every
                ' call.
                MyBase.IsContentShowing = True

                If MyBase.IsContentShowing Then

                    Me._businessLogic.RefreshGrids_MainTab()

                End If

                ' An abort raised while refreshing grids skips the permission, state and focus
                ' updates below.
                If MyBase.IsAbortAndClose Then

                    Exit Sub

                End If

                Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange)

                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then

                    MainForm.RefreshMenuItems()

                End If

            Catch ex As Common.Structures.ScreenDataException

                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' The critical error is raised only when the abort was not a validation abort.
                If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Return Me._view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

            Me._businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            If Not MyBase.InitialControl Is Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.[Select]()
            Else
                Me.SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Skips controls with TabStop False by recursing. currentIndex rises before the limit
        ''' test, so with the default limit of 50 the 51st call returns Nothing and at most 50
        ''' lookups are made on the form; it also returns Nothing when the form has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            Dim control As Control

            currentIndex += 1

            If currentIndex > limit Then

                Return Nothing

            End If

            control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If control IsNot Nothing AndAlso Not control.TabStop Then

                Return GetNextControl(control, isForward, currentIndex, limit)

            Else

                Return control

            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Wraps past the last tab stop back to the first, and includes controls nested in
            ' containers.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects its first tab-stop control.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' A text box given focus this way has its selection reset.
            If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

            End If

        End Sub

    End Class

End Namespace
