' Builds and drives the US student loan interest editor dialog. Initialise sets the dialog's size
' and title and checks the user's permission for the "TDO Submissions" group. It then creates the
' Fields, DataBinder, BusinessLogic, Controller and View objects, each given this configuration as
' its shared hub. ShowScreen clears cached screen data, runs Refresh, makes the save button the
' Enter-key default and records the initial control values. Refresh reloads the controls from data
' when needed, then reapplies permissions and state and sets focus. Any failure during Initialise
' or Refresh marks the screen to abort and close.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports Microsoft.VisualBasic.CompilerServices
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Panel = RalnoRo.WinForms.Controls.Panels.Panel
Imports System.Windows.Forms
Imports TELRAREL.Common.Interfaces
Imports RalnoRo.WinForms.Base
Imports ComboBox = RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
Imports Label = RalnoRo.WinForms.Controls.Labels.Label
Imports BaseControl = RalnoRo.WinForms.Controls.Base.BaseControl

Namespace TaxReturn_USStudentLoan.Editor

#Region " Configuration "

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration


#Region " Private "

        ''' <summary>
        ''' Created once in Initialise and reused after that; they stay Nothing if access is denied.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _SpawnParameters As SpawnParameters

        ''' <summary>
        ''' By default a save closes the dialog and does not reset it; only code in the same
        ''' assembly can change these flags.
        ''' </summary>
        Private _IsCloseOnSave As Boolean = True
        Private _IsResetOnSave As Boolean = False

#End Region

#Region " Public Properties "

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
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

#End Region

        ' Main Screen Control Constructors
#Region " Constructors "

#Region " Screen "

        ''' <summary>
        ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl calls through it
        ''' are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm
            End Get
        End Property

#End Region
#Region " BusinessLogic "

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

#End Region
#Region " DataBinder "

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

#End Region
#Region " Fields "

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

#End Region
#Region " State Shortcuts "

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton"; the match is by
        ''' name, not by reference to the cancel button field.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

#End Region

#End Region

        ' - Main Screen Interface -------------------------------------------------------------------------------

#Region " Initialise "

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' IsInitialised is cleared so the next Refresh reloads the controls whatever the dirty
            ' state is, and ClearAbortAndClose drops any abort flag left from an earlier run.
            IsInitialised = False
            ' Main Screen Interface Controls
            ClearAbortAndClose()

            DialogWidth = 290
            DialogHeight = 226

            ScreenName = "TaxReturn_USStudentLoan.Editor"
            ScreenTitle = "US Student Loan Interest"

            ' Check Security Status of Parent Menu
            Dim userAccessType As PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False)
            ' On denial the method returns before any collaborator is created, so Fields and the
            ' other objects stay unset.
            If userAccessType = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
                ' handlers, so both must exist first; the Is Nothing guards let a repeated
                ' Initialise keep the existing objects.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch sdx As ScreenDataException
                ' A ScreenDataException passes its parameter text and user-facing message through,
                ' while any other exception is recorded generically.
                SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region
#Region " ApplyInitialPermissions "

        ''' <summary>
        ''' Applies permission types to the yes/no combo box, its label and the save button; the
        ''' cancel button is left as it is.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .USStudentLoanYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USStudentLoanYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#End Region
#Region " Show "

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached combo item is cleared, so clearing it does
            ' not fire the SelectedValueChanged handler.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.USStudentLoanYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False
            Refresh()
            ' Makes Enter press the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Runs after Refresh so the recorded starting values match what the controls have just
            ' loaded; IsInitialised is set last.
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

#End Region
#Region " Refresh "

        Public Overrides Sub Refresh()
            Try
                ' Example: on first show IsInitialised is False, so the controls reload; after
                ' that they reload only when the binder is dirty or the screen data is not valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True

                ' Complete UI Refresh
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.UserInterface)
                _businessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch sdx As ScreenDataException
                SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a critical error is raised here only when IsNotValidation
                ' also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

#Region " GetScreenView "

        ''' <summary>
        ''' Needs Initialise to have created _view first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel

            Return _view.CreateScreen

        End Function

#End Region


        ' - Main Screen Control -------------------------------------------------------------------------------

#Region " Control Events "

        ' Generated By Controls
#Region " KeyDown "

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

        ' End Control Events
#End Region

        ' - Main Screen Control -------------------------------------------------------------------------------

        ' --- Custom Code ------------------------------------------------------------------------------------

#Region " Methods "

#Region " Focus "

        ''' <summary>
        ''' Uses InitialControl when one is set and otherwise falls back to the first tab stop on
        ''' the dialog.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region

#Region " Next Control "

        ''' <summary>
        ''' Walks the tab order and skips controls whose TabStop is False, one recursive call per
        ''' control. Example: if two labels with TabStop False sit before a combo box, the calls run
        ''' with index 1, 2 and 3 and return the combo box. After limit steps (50 by default) it
        ''' returns Nothing, which ends a run of controls that never reaches a tab stop. It also
        ''' returns Nothing at the end of the order.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            End If

            Return nextControl
        End Function

#End Region

#Region " SelectNextControl "

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' The flags select tab stops only, search nested containers and wrap around from the
            ' last control to the first.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

#End Region

#Region " Select First Valid Data Entry Control "

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself selects its first tab stop. If that is a
            ' NonMaskedTextBox, its selection is reset.
            Screen.SelectNextControl(Screen, True, True, True, True)

            Dim txt As NonMaskedTextBox
            txt = TryCast(Screen.ActiveControl, NonMaskedTextBox)
            If txt IsNot Nothing Then txt.ResetSelection()
        End Sub

#End Region

#End Region

        ' End Custom Code

    End Class

#End Region

End Namespace
