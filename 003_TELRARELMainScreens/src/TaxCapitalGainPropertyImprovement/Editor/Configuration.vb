' Configuration for the property-improvement editor dialog, driving its life cycle. Initialise
' checks the TDO Submissions permission and builds the Fields, DataBinder, BusinessLogic,
' Controller and View helpers, each holding a reference back to this object. ShowScreen clears the
' cached screen data, runs Refresh, makes Save the accept button and records initial control
' values before marking the screen initialised. IsInitialised stays False until then, which tells
' the DataBinder to reset the controls and take the record ID from the spawn parameters.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxCapitalGainPropertyImprovement.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "FIELDS"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Private _SpawnParameters As SpawnParameters
        Private _IsCloseOnSave As Boolean = True
        Private _IsResetOnSave As Boolean = False

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Set by Initialise from the interface passed in, which is converted to the concrete
        ''' SpawnParameters type. On first load the DataBinder reads the record, property and return
        ''' IDs from it.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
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

        ''' <summary>
        ''' Untyped, so the calls made through it, such as GetNextControl, SelectNextControl and
        ''' ActiveControl, are late-bound against whatever DialogForm holds.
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "EVENTS"

#End Region

#Region "DISPLAY AND REFRESH"

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Cleared before anything else, so the next Refresh treats the screen as a first load
            ' and resets the controls.
            Me.IsInitialised = False

            ClearAbortAndClose()
            Me.DialogWidth = 620
            Me.DialogHeight = 342
            Me.ScreenName = "TaxCapitalGainPropertyImprovement.Editor"
            Me.ScreenTitle = "Real Property Improvement"
            ' On denial the method exits before any helper is built, so no event handlers are
            ' wired and the rest of the setup does not run.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each helper is built only if missing, so calling Initialise again reuses them
                ' and the Controller does not attach its handlers a second time. The order
                ' matters: the Controller's constructor reads Fields and BusinessLogic to wire
                ' events, so both must exist before it.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Either catch above flags the abort, and the critical-error report is raised here
                ' once for both.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With _fields
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .ImprovementAmtTextBox.ControlPermissions.ApplyPermissionType()
                .ImprovementAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ImprovementDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ImprovementDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .ImprovementTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ImprovementTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OtherImprovementTextTextBox.ControlPermissions.ApplyPermissionType()
                .OtherImprovementTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PropertyShortAddressTextBox.ControlPermissions.ApplyPermissionType()
                .PropertyShortAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached items are cleared. Suppression is lifted
            ' again before Refresh, because RefreshControls sets and clears it itself.
            Settings.WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM = Nothing

            Settings.WFSV.IsSuppressEvents = False
            Me.Refresh()

            ' Set after Refresh has loaded the controls, so pressing Enter on the form triggers
            ' the Save button.
            DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            _dataBinder.SetControlInitialValues()

            ' From here on, Refresh keeps the loaded record ID instead of taking it from the spawn
            ' parameters again.
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Reloads when any of three things holds: this is the first load, there are
                ' unsaved changes, or the screen data is no longer valid. Otherwise the controls
                ' keep their current values.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls() 'Only Refresh if Not Refreshed or Dirty

                Me.IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.UserRefresh, Nothing)

                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Only non-validation aborts are reported as critical errors; validation aborts
                ' are not reported here.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Prefers a designated InitialControl, giving it both focus and selection. Without one,
        ''' the first tab stop on the screen is selected.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl, skipping controls whose TabStop is False by
        ''' recursing. currentIndex counts the calls: the first call raises it from 0 to 1, and with
        ''' the default limit of 50 the 51st call returns Nothing, so a ring of controls that all
        ''' lack a tab stop cannot recurse forever.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return Me.GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit) 'To force true when looking from a disabled tab control as false moved you to a disabled tab control
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
            ' that receives focus then has its text selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

#End Region

    End Class
End Namespace
