' Sets up and runs the dialog for entering IRS stimulus payment answers. Initialise first checks
' the user's permission, then builds the screen's parts in order (Fields, DataBinder,
' BusinessLogic, Controller, View); the order matters because the Controller constructor reads
' Fields and BusinessLogic from this object. ShowScreen clears cached combo values with events
' suppressed, then refreshes, and sets IsInitialised only at the end. Later Refresh calls reload
' controls only when the binder is dirty or the screen data is invalid. Errors in either phase go
' through SetAbortAndClose and may end in MainForm.ScreenCriticalError.
#Region " Imports "

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

#End Region

Namespace TaxReturn_IRSStimulusPayment.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' The collaborators are created in Initialise with If(x, New ...), so calling Initialise again
    ''' keeps the existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region " Properties "

    ''' <summary>
    ''' DialogForm is returned as Object, so member calls made through Screen, such as ActiveControl
    ''' and GetNextControl, are late-bound and resolved at run time.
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
            ' DirectCast throws if _fields holds another type, and returns Nothing if Initialise
            ' has not created it.
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Matches on the active control's Name string rather than on a reference to a
            ' particular button.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Methods "

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Cleared first so that the first Refresh after this always reloads the controls.
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 420
        DialogHeight = 400

        ScreenName = "TaxReturn_IRSStimulusPayment.Editor"
        ScreenTitle = "IRS Stimulus Payments"

        ' On denial the method returns before any collaborator is created, so the fields and
        ' binder stay as they were.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
            Return
        End If

        Try
            _fields = If(_fields, New Fields(Me))
            _dataBinder = If(_dataBinder, New DataBinder(Me))
            _businessLogic = If(_businessLogic, New BusinessLogic(Me))
            _controller = If(_controller, New Controller(Me))
            _view = If(_view, New View(Me))
        Catch dataEx As ScreenDataException
            ' The ScreenDataException branch passes its parameter text and user-facing message on;
            ' any other exception is passed on alone.
            SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Finally runs after either catch and escalates only when an abort flag was actually
            ' set.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Applies permissions to each combo box and text box, to its label, and to the save button;
    ''' MainCancelButton is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .IRSNotice1444YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulus2ndPaymentAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulus2ndPaymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulus3rdPaymentAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulus3rdPaymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulusPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulusPaymentAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .IRSStimulusPaymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Set all cache items to nothing.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.IRSNotice1444YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Runs while IsInitialised is still False, so the controls are always reloaded on first
        ' show.
        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        _dataBinder.SetControlInitialValues()
        ' Set last, so later Refresh calls skip reloading unless the binder is dirty or the data
        ' is invalid.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' For example, if the screen is initialised, not dirty and valid, the reload is
            ' skipped, but permissions, state and focus are still refreshed below.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Main_Refresh, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch dataEx As ScreenDataException
            SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, escalation here also needs IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl Is Nothing Then
            SelectFirstControl()
        Else
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
    ''' counts the steps; with the default limit of 50, the 51st step returns Nothing. This also
    ''' happens when a call returns Nothing from Screen.GetNextControl.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctrl As Control = Screen.GetNextControl(currentControl, isForward)

        If ctrl IsNot Nothing AndAlso Not ctrl.TabStop Then
            Return GetNextControl(ctrl, True, currentIndex, limit)
        End If

        Return ctrl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' The three True arguments limit the search to tab stops, include nested controls and wrap
        ' around at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects the first tab-stop control in the dialog.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
