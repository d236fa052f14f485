' Runs the tax-home-history editor dialog. Initialise checks a security group, then builds the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View objects, passing each one
' this configuration. ShowScreen clears the cached screen data and calls Refresh, which reloads
' controls through DataBinder when needed and runs the post-initialise hook on the first showing.
' Refresh then asks BusinessLogic to update permissions and state. Exceptions from Initialise and
' Refresh go through SetAbortAndClose and are reported to the main form as a critical screen
' error. State is an immutable value type that holds five flags, set only by its constructor.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxHomeHistory.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
        ''' <summary>
        ''' No type is declared, so the property is typed Object and calls made on it, such as
        ''' ActiveControl and SelectNextControl, are resolved at run time against DialogForm.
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
                ' Casts the base-class _fields back to this screen's Fields type, which Initialise
                ' creates.
                Return CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the name of the focused control with the literal "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
        Public Overloads Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' IsInitialised is reset here so that the next Refresh takes its first-showing path: a
            ' full reload plus PostInitialise.
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 420
            DialogHeight = 313
            ScreenName = "TaxHomeHistory.Editor"
            ScreenTitle = "Tax Home Details"
            ' When access is denied, the method returns before any collaborator is built, so
            ' Fields, DataBinder and the others stay Nothing.
            If SCREENDATA.IsSecurityAccessDenied("TDO Submissions") Then
                AccessDenied("User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If
            Try
                ' Each collaborator is created only when it is missing, so a repeated Initialise
                ' keeps the existing instances. CustomMethods.Initialise runs only after all six
                ' exist.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                _customMethods.Initialise()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs whether or not an exception occurred, so any abort flag set during setup,
                ' including by the catches above, is passed to the main form.
                If IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        Public Overloads Overrides Sub ApplyInitialPermissions()
            ' Applies the configured permission type to every editable control and its label, and
            ' to the save and delete buttons.
            With Fields()
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .EndDateTextBox.ControlPermissions.ApplyPermissionType()
                .EndDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overloads Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            ' Clears the record and both combo-box lookup caches while events are suppressed,
            ' before Refresh runs.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Makes Enter on the dialog trigger the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            ' Runs after Refresh, so the start date recorded as the initial value is the one just
            ' loaded.
            DataBinder.SetControlInitialValues()
            ' Set last, so the Refresh call above still counts as the first showing.
            IsInitialised = True
        End Sub
        Public Overloads Overrides Sub Refresh()
            Try
                ' Controls are reloaded on the first showing, when edits are pending, or when the
                ' screen data reports invalid. Otherwise the current control values stay.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
                IsContentShowing = True
                If Not IsInitialised Then
                    ' Only on the first showing. A validation message is shown and the screen
                    ' closes through ValidateAndClose. Any other message is thrown and handled by
                    ' the catch below as an abort.
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If
                _businessLogic.Main_RefreshControlPermissions()
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' Permissions, subtitle and state are refreshed before focus is placed, so the
                ' initial control is chosen against the updated screen.
                If RENNONOR.IsRefreshMenuCount Then TELRAREL.Main.MainForm.RefreshMenuItems()
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' The critical-error report is skipped when the abort is flagged as a validation.
                If IsAbortAndClose AndAlso IsNotValidation Then TELRAREL.Main.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        Public Overloads Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function
        Public Overloads Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        Public Overloads Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
        ''' <summary>
        ''' Walks the tab order recursively and skips any control whose TabStop is False.
        ''' currentIndex counts the steps taken. With the default limit of 50, the call in which
        ''' currentIndex reaches 51 returns Nothing. Nothing is also returned when the form finds no
        ''' next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Passes True for tabStopOnly, nested and wrap, so selection moves only among tab
            ' stops, includes child controls, and wraps at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop. If that control is a
            ' NonMaskedTextBox, its text selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub
    End Class
    ''' <summary>
    ''' Read-only snapshot of five flags, assigned only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasProformaData As Boolean
        Public ReadOnly Property InclSpouse_IsNo As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasProformaData = HasProformaData
            Me.InclSpouse_IsNo = InclSpouse_IsNo
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure
End Namespace
