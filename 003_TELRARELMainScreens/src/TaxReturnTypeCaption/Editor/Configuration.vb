' Builds and runs an editor screen. Configuration is the hub. Initialise checks a security
' permission first, then creates Fields, DataBinder, BusinessLogic, Controller and View in that
' order, each only if not yet built, and passes each one this Configuration so they can reach one
' another. Controller connects control events to BusinessLogic handlers, so it needs Fields and
' BusinessLogic to exist first. ShowScreen clears cached items, refreshes, and only then marks the
' screen initialised; Refresh reads that flag to decide whether to rebind controls. State is a
' fixed pair of add and edit flags.
Imports CSWFBASE = RalnoRo.WinForms.Base
Imports CSWFIBASE = RalnoRo.WinForms.Interfaces
Imports CSWFSettings = RalnoRo.WinForms.Settings
Imports CSWFSec = RalnoRo.WinForms.Security

Namespace TaxReturnTypeCaption.Editor

      Public Class Configuration
            Inherits CSWFBASE.Configuration

            Private _view As View
            Private _dataBinder As DataBinder
            Private _businessLogic As BusinessLogic
            Private _Controller As Controller
            Public Property SpawnParameters As SpawnParameters
            Friend Property IsCloseOnSave As Boolean = True
            Friend Property IsResetOnSave As Boolean = False


            ''' <summary>
            ''' Declared without a type, so it is Object, and calls made through it such as
            ''' ActiveControl, GetNextControl and SelectNextControl are late-bound on the dialog
            ''' form.
            ''' </summary>
            Friend ReadOnly Property Screen
              Get
                  Return DialogForm
              End Get
            End Property

            Friend ReadOnly Property BusinessLogic As BusinessLogic

              Get
                  Return _BusinessLogic
              End Get
            End Property

            Friend ReadOnly Property DataBinder As DataBinder

              Get
                  Return _DataBinder
              End Get
            End Property

              Friend ReadOnly Property Fields As Fields

                Get
                  Return _Fields
                End Get
              End Property

              ''' <summary>
              ''' Matches by control name, so it is true only when the focused control is named
              ''' exactly CancelButton; it reads ActiveControl, so a control must have focus.
              ''' </summary>
              Friend ReadOnly Property IsCancelButtonActive As Boolean
                Get
                  Return Me.Screen.ActiveControl.Name = "CancelButton"
                End Get
              End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As CSWFIBASE.ISpawnParameters)

                    Me.SpawnParameters = spawnParameters
                  ' Resets the initialised flag and any earlier abort state, so a repeated
                  ' Initialise starts clean and the Finally check below reflects only this run.
                  IsInitialised = False
                  ClearAbortAndClose()

                  DialogWidth = 1220
                  DialogHeight = 806
                  ScreenName = "TaxReturnTypeCaption.Editor"
                  ScreenTitle = "Web Caption"

                  ' On Access Denied the method exits before any collaborator is created, so none
                  ' of the screen's parts are built for that user.
                  If CSWFSettings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Version and Captions", False) = CSWFSec.PermissionType.AccessDenied Then
                      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Version and Captions"), "You do not have permission to access to this screen")
                      Exit Sub
                  End If

                  Try
                      ' The order matters: Controller reads config.Fields and config.BusinessLogic
                      ' in its constructor, so both must already be built when it is created.
                      If _Fields Is Nothing Then
                          _Fields = New Fields(Me)
                      End If

                      If _DataBinder Is Nothing Then
                          _DataBinder = New DataBinder(Me)
                      End If

                      If _BusinessLogic Is Nothing Then
                          _BusinessLogic = New BusinessLogic(Me)
                      End If

                      If _Controller Is Nothing Then
                          _Controller = New Controller(Me)
                      End If

                      If _View Is Nothing Then
                          _View = New View(Me)
                      End If

                  Catch ex As Common.Structures.ScreenDataException
                      ' ScreenDataException carries parameter text and a user-facing message,
                      ' which are passed on; any other exception aborts with the exception alone.
                      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                  Catch ex As Exception
                      SetAbortAndClose(ex)
                  Finally
                      ' Runs whether or not construction failed; it reports a critical error to
                      ' the main form only if one of the catches set the abort flag.
                      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
                  End Try
              End Sub

              ''' <summary>
              ''' Applies the permission type to each editable field, its label and three buttons;
              ''' MainCancelButton gets no permission here.
              ''' </summary>
              Public Overrides Sub ApplyInitialPermissions()

                  With Fields
                      .CaptionTextBox.ControlPermissions.ApplyPermissionType
                  .CaptionTextBox_Label.ControlPermissions.ApplyPermissionType
                  .CCHExportQuestionInfoStatusIDComboBox.ControlPermissions.ApplyPermissionType
                  .CCHExportQuestionInfoStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType
                  .CCHImportQuestionInfoStatusIDComboBox.ControlPermissions.ApplyPermissionType
                  .CCHImportQuestionInfoStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType
                  .ColumnNameTextBox.ControlPermissions.ApplyPermissionType
                  .ColumnNameTextBox_Label.ControlPermissions.ApplyPermissionType
                  .CopyQuestionInfoStatusIDComboBox.ControlPermissions.ApplyPermissionType
                  .CopyQuestionInfoStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType
                  .InternalNotesTextBox.ControlPermissions.ApplyPermissionType
                  .InternalNotesTextBox_Label.ControlPermissions.ApplyPermissionType
                  .MasterCaptionTextBox.ControlPermissions.ApplyPermissionType
                  .MasterCaptionTextBox_Label.ControlPermissions.ApplyPermissionType
                  .ScreenFullCaptionTextBox.ControlPermissions.ApplyPermissionType
                  .ScreenFullCaptionTextBox_Label.ControlPermissions.ApplyPermissionType
                  .TaxReturnTypeFullNameTextBox.ControlPermissions.ApplyPermissionType
                  .TaxReturnTypeFullNameTextBox_Label.ControlPermissions.ApplyPermissionType
                  .Main_AddDBCaptionKeywordButton.ControlPermissions.ApplyPermissionType
                  .MainSaveButton.ControlPermissions.ApplyPermissionType
                  .MainDeleteButton.ControlPermissions.ApplyPermissionType
                End With

              End Sub

        Public Overrides Sub ShowScreen()
                    ' Events are suppressed while the cached item and the three combo box cache
                    ' items are cleared, so handlers that react to those changes stay quiet.
                    ' Suppression is lifted before Refresh so its updates raise events normally.
                    CSWFSettings.WFSV.IsSuppressEvents = True

                  SCREENDATA.CacheItem = Nothing
                  SCREENDATA.CCHExportQuestionInfoStatusIDComboBox_CACHEITEM = Nothing
                  SCREENDATA.CCHImportQuestionInfoStatusIDComboBox_CACHEITEM = Nothing
                  SCREENDATA.CopyQuestionInfoStatusIDComboBox_CACHEITEM = Nothing

                  CSWFSettings.WFSV.IsSuppressEvents = False

                  Refresh()

                  ' Pressing Enter on the dialog clicks Save.
                  DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

                  DataBinder.SetControlInitialValues()

                  ' Set last, so the Refresh call above always rebinds controls on first show.
                  IsInitialised = True
              End Sub

        Public Overrides Sub Refresh()

                  Try
                      ' Controls are rebound on first show, when the binder holds unsaved changes,
                      ' or when screen data is not valid. For example, a later Refresh on clean,
                      ' valid data skips rebinding and leaves the controls as they are.
                      If Not IsInitialised OrElse
                          _DataBinder.IsDirty OrElse
                          Not SCREENDATA.IsValid Then

                          _DataBinder.RefreshControls()
                      End If

                      IsContentShowing = True

                      ' Permissions are re-evaluated as a Refresh interaction with no triggering
                      ' control, before the subtitle, state and traffic light are updated.
                      Me._BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                      Me._BusinessLogic.RefreshState()

                      SelectInitialControl()
                      Me._BusinessLogic.ApplyTrafficLight()

                      If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                          MainForm.RefreshMenuItems()
                      End If


                  Catch ex As Common.Structures.ScreenDataException
                      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                  Catch ex As Exception
                      SetAbortAndClose(ex)
                  Finally
                      ' Unlike Initialise, a failure is reported to the main form only when
                      ' IsNotValidation also holds.
                      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
                  End Try
              End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
          Return _View.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
          _BusinessLogic.KeyDown(key)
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
            ''' Finds the next control that is a tab stop by recursing past controls that are not.
            ''' currentIndex counts the lookups and limit caps them, so with the default limit of
            ''' 50, the 51st lookup returns Nothing instead of looping. Recursive steps always
            ''' search forward, whatever isForward was.
            ''' </summary>
            Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
          Dim ctl As Control

          currentIndex += 1

          If currentIndex > limit Then
            Return Nothing
          End If

          ctl = Screen.GetNextControl(currentControl, isForward)

          If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
            Return GetNextControl(ctl, True, currentIndex, limit)
          Else
            Return ctl
          End If
        End Function

            Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
              ' Arguments are: direction, tab-stop controls only, include nested controls, and
              ' wrap around past the last control.
              Screen.SelectNextControl(currentControl, isForward, True, True, True)
            End Sub

        Friend Sub SelectFirstControl()

                  ' Starting from the form itself selects its first tab-stop control. A
                  ' NonMaskedTextBox that receives focus then has its selection reset.
                  Screen.SelectNextControl(Screen, True, True, True, True)

                  If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                      CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
                  End If
              End Sub

          End Class

    ''' <summary>
    ''' Immutable: both flags are set only through the constructor and exposed read-only.
    ''' </summary>
    Public Structure State

        Private _Add As Boolean
        Private _Edit As Boolean

        Public ReadOnly Property Add() As Boolean
            Get
                Return _Add
            End Get
        End Property
        Public ReadOnly Property Edit() As Boolean
            Get
                Return _Edit
            End Get
        End Property

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure

    ''' <summary>
    ''' Works only in its constructor, routing each button click, text change and combo box value
    ''' change to the matching BusinessLogic handler on the same Configuration.
    ''' </summary>
    Public Class Controller

        Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                  AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                  AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                  AddHandler .Fields.Main_AddDBCaptionKeywordButton.Click, AddressOf .BusinessLogic.MAIN_ADDDBCAPTIONKEYWORDBUTTON_Click
                  AddHandler .Fields.CaptionTextBox.TextChanged, AddressOf .BusinessLogic.CaptionTextBox_TextChanged
                  AddHandler .Fields.CCHExportQuestionInfoStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHExportQuestionInfoStatusIDComboBox_SelectedValueChanged
                  AddHandler .Fields.CCHImportQuestionInfoStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHImportQuestionInfoStatusIDComboBox_SelectedValueChanged
                  AddHandler .Fields.CopyQuestionInfoStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CopyQuestionInfoStatusIDComboBox_SelectedValueChanged
                  AddHandler .Fields.InternalNotesTextBox.TextChanged, AddressOf .BusinessLogic.InternalNotesTextBox_TextChanged

            End With

        End Sub

    End Class

End Namespace
