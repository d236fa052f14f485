' Sets up the Other Info editor dialog for one tax return and drives its loading, refreshing and
' focus handling. Initialise checks the TDO Submissions permission and then builds Fields,
' DataBinder, BusinessLogic, Controller and View, each only if it is not already built. They are
' built in that order because the Controller constructor wires Fields events to BusinessLogic
' handlers. ShowScreen clears the SCREENDATA cache items and calls Refresh, which has the
' DataBinder reload the controls and then has BusinessLogic reapply permissions and state.
' Failures in Initialise and Refresh go through SetAbortAndClose and can raise
' MainForm.ScreenCriticalError.
Namespace TaxReturn_OtherInfo.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variables "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False


#End Region

#Region " Properties "

        ''' <summary>
        ''' Returns the base DialogForm with no declared type, so calls made through it, such as
        ''' ActiveControl, GetNextControl and SelectNextControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return Me.DialogForm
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
                Return MyBase._fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton"; the match is by
        ''' name, not by reference to the Fields cancel button.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region " Construction and Initialisation "

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' The cast expects this screen's own SpawnParameters type; any other ISpawnParameters
            ' implementation throws here, before the Try block can route the error to
            ' SetAbortAndClose.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Clearing IsInitialised makes the next Refresh reload every control, and makes
            ' DataBinder.RefreshControls reset the fields from SpawnParameters.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 400
            Me.ScreenName = "TaxReturn_OtherInfo.Editor"
            Me.ScreenTitle = "Other Info"

            ' Exiting here skips the Try block, so the Finally below never runs and a denied user
            ' gets AccessDenied rather than ScreenCriticalError.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Fields and BusinessLogic must exist before Controller, whose constructor
                ' subscribes BusinessLogic handlers to Fields controls; on re-initialisation each
                ' existing object is kept.
                If MyBase._fields Is Nothing Then MyBase._fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
                Exit Sub
            Finally
                ' Runs after either Catch has set the abort flag, so any construction failure is
                ' passed on to MainForm.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

#End Region

#Region " Initial Permissions "

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .OtherFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .OtherFileYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OtherInfoTextTextBox.ControlPermissions.ApplyPermissionType()
                .OtherInfoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OtherInfoYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .OtherInfoYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

#End Region

#Region " Showing and Refreshing Screen and Refreshing Data "

        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.OtherFileYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OtherInfoYNAnswerIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False from Initialise, so this Refresh always reloads the
            ' controls; it becomes True only after the first full show.
            Me.Refresh()

            ' Pressing Enter on the dialog then clicks the main save button.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub


        Public Overrides Sub Refresh()
            Try
                ' Reloads only on first show, when the DataBinder reports unsaved edits, or when
                ' SCREENDATA is not valid; otherwise the current control values are kept and only
                ' permissions and state are reapplied.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                MyBase.IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Loading)

                _businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
                Exit Sub
            Finally
                ' Unlike Initialise, an abort here is passed to MainForm only when IsNotValidation
                ' is also set.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub


#End Region

#Region " Getting the View Screen"

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

#End Region

#Region " Key Down "

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " Determine and Select the Initial Control "

        Public Overrides Sub SelectInitialControl()

            ' A preset InitialControl takes priority; otherwise focus goes to the first tab stop
            ' on the dialog.
            If Not Me.InitialControl Is Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If


        End Sub

#End Region

#Region " Control Navigation "

        ''' <summary>
        ''' Finds the next tab-stop control by recursing past controls whose TabStop is False,
        ''' counting hops in currentIndex. The first call makes currentIndex 1, so with the default
        ''' limit of 50 the 51st hop returns Nothing. This ends the recursion when no control has a
        ''' tab stop. Nothing is also returned when the dialog has no further control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the dialog itself, with tabStopOnly, nested and wrap all True, selects
            ' the first tab-stop control in tab order.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class
End Namespace
