' Sets up and drives the Identity Protection PIN editor dialog. Initialise checks the user's
' access and then builds Fields, DataBinder, BusinessLogic, Controller and View, passing each this
' object as the shared hub they reach one another through. ShowScreen clears the cached data, runs
' Refresh, and only afterwards marks the screen initialised, so that first Refresh sees
' IsInitialised False and reloads every control. Refresh reloads controls when needed and
' reapplies permissions and state through BusinessLogic. Failures in either path become an
' abort-and-close flag, which is then reported to the main form as a critical screen error.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_IPPIN.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
        ''' <summary>
        ''' The collaborators are built once per instance, because the Is Nothing guards in
        ''' Initialise reuse existing objects if it runs again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region 'Declarations

#Region "Properties"

        ''' <summary>
        ''' Typed as Object, so calls on it such as GetNextControl, SelectNextControl and
        ''' ActiveControl are resolved at run time against the dialog form.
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
                Return _fields
            End Get
        End Property

#End Region 'Properties

#Region "Functions"
        ''' <summary>
        ''' True only while the focused control is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            SpawnParameters = parameters
            ' Reset so the next ShowScreen and Refresh treat this as a first load and DataBinder
            ' clears every field. ClearAbortAndClose drops any abort left over from an earlier
            ' run.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 320
            DialogHeight = 313

            ScreenName = "TaxReturn_IPPIN.Editor"
            ScreenTitle = "Identity Protection PIN"

            ' Users denied the "TDO Submissions" group get AccessDenied, and none of the
            ' collaborators are built.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
            Else
                Try
                    ' Order matters: Controller attaches handlers from Fields controls to
                    ' BusinessLogic methods, so both must exist before it is built, and View comes
                    ' last.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                Catch ex As Structures.ScreenDataException
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    SetAbortAndClose(ex)
                Finally
                    ' Runs after either catch, so any abort set during construction is reported to
                    ' the main form.
                    If IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Each editable control, its label and the save button each apply their own configured
        ''' permission type.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .IPPINTextBox.ControlPermissions.ApplyPermissionType()
                .IPPINTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IPPINYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .IPPINYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseIPPINTextBox.ControlPermissions.ApplyPermissionType()
                .SpouseIPPINTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseIPPINYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseIPPINYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The cache slots are cleared with events suppressed. The Refresh below fetches them
            ' again, because IsInitialised is still False at this point.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.IPPINYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseIPPINYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            Refresh()
            ' Makes Enter in the dialog trigger the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' Set last, so the Refresh above has already run its first-load reset and
            ' spawn-parameter setup.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded on first load, when IsDirty is set, or when the cached
                ' data is not valid. Otherwise the current values are kept and only permissions
                ' and state are refreshed.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Normal)
                _businessLogic.RefreshState()

                SelectInitialControl()

                If Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Only aborts that are not validation failures are escalated as a critical screen
                ' error.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub [KeyDown](key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl and recurses past any control whose TabStop is
        ''' False. currentIndex counts the hops and limit caps them: with the default of 50, the
        ''' first call makes currentIndex 1, and if 50 controls in a row lack TabStop, the 51st call
        ''' returns Nothing. A Nothing from the form is returned as is.
        ''' </summary>
        Friend Function GetNextControl(
      currentControl As Control,
      isForward As Boolean,
      Optional currentIndex As Integer = 0,
      Optional limit As Integer = 50
    ) As Control

            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim retControl As Control =
            Screen.GetNextControl(
                ctl:=currentControl,
                forward:=isForward
            )

            If retControl IsNot Nothing AndAlso Not retControl.TabStop Then
                Return GetNextControl(retControl, True, currentIndex, limit)
            Else
                Return retControl
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Moves focus to the next tab-stop control, going into nested containers and wrapping
            ' from the last control back to the first.
            Screen.SelectNextControl(
                ctl:=currentControl,
                forward:=isForward,
                tabStopOnly:=True,
                nested:=True,
                wrap:=True
            )
        End Sub

        Friend Sub SelectFirstControl()
            ' Passing the form itself as ctl starts the search at the beginning of its tab order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' If a text box receives focus this way, its selection is reset.
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region 'Functions

    End Class

End Namespace
