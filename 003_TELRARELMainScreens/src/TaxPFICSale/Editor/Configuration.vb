' Configures the passive foreign investment sale editor screen. Initialise checks the user's
' permission, then builds Fields, DataBinder, BusinessLogic, Controller and View, each given this
' configuration. Controller must come after Fields and BusinessLogic because its constructor reads
' both to attach event handlers. ShowScreen clears cached screen data, refreshes, and loads the
' initial control values. Refresh reapplies permissions and state. Failures in Initialise or
' Refresh are passed to SetAbortAndClose and can raise MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels

Namespace TaxPFICSale.Editor
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Friend ReadOnly Property Screen As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

        Property SpawnParameters As SpawnParameters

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

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' Screen is typed Object, so this member access is late bound and resolved at run
                ' time against the dialog form.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            ' IsInitialised is reset so that the first Refresh always reloads the controls.
            ' ClearAbortAndClose drops any earlier abort, so the Finally check reflects only this
            ' call.
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 371
            ScreenName = "TaxPFICSale.Editor"
            ScreenTitle = "Passive Foreign Investment Sales"

            ' ADD USER PERMISSION CODE
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                ' Returning here means none of the screen objects are built for a denied user.
                Return
            End If

            Try

                ' Each object is created only when it is Nothing, so a repeated Initialise reuses
                ' existing objects and does not make a second Controller that would attach its
                ' handlers again.
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                If _controller Is Nothing Then _controller = New Controller(Me)

                If _view Is Nothing Then _view = New View(Me)

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' This runs after either catch, so both exception kinds end in the critical error
                ' path once the abort flag is set.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                ' Permissions are applied to each input and to its label separately, so a label's
                ' state follows its own permission settings.
                .PurchaseValueTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseValueTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SaleDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .SaleNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType()
                .SaleNoOfUnitsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleValueTextBox.ControlPermissions.ApplyPermissionType()
                .SaleValueTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SoldInFullYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SoldInFullYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TaxPFICFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .TaxPFICFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()


            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The suppress flag stays raised only while the cache items are cleared. It is lowered
            ' before Refresh, so Refresh and the steps after it run with events enabled.
            WFSV.IsSuppressEvents = True

            ' AUDIT: Reset the Cache Item for an AuditTrail Screen. Otherwise the old data will be loaded

            SCREENDATA.CacheItem = Nothing

            SCREENDATA.SoldInFullYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False at this point, so this Refresh always calls
            ' RefreshControls.
            Refresh()

            ' Pressing Enter in the dialog activates the save button.
            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            ' From here on, Refresh reloads controls only when the binder is dirty or SCREENDATA
            ' is invalid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Controls are rebuilt on the first load, after unsaved edits, or when the screen
                ' data is invalid. Otherwise the current values are left as they are.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then _dataBinder.RefreshControls()

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions()
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch cx As ScreenDataException
                Me.SetAbortAndClose(cx, cx.Message, cx.ParameterText, cx.UserErrorMessage)

            Catch ex As Exception
                Me.SetAbortAndClose(ex)

            Finally
                ' Unlike Initialise, the critical error is raised only when IsNotValidation also
                ' holds.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel

            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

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

        ''' <summary>
        ''' Walks the tab order, skipping controls whose TabStop is False. currentIndex counts
        ''' steps, and each recursion searches forward regardless of the original direction. With
        ''' the default limit of 50, the 51st step returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, True, currentIndex, limit)

            Return nextControl

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Uses the standard WinForms arguments: tab stops only, nested children included, and
            ' wrapping past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects the first tab stop. A non-masked text box then
            ' has its selection reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class
End Namespace
