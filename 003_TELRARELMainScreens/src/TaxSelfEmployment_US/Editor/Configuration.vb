' Sets up and drives the US self-employment income editor dialog. Initialise checks the user's
' TDO_SUBMISSIONS permission, builds the screen's collaborators once, each given this
' configuration, and then runs the custom initialisation. ShowScreen clears the cached selections,
' calls Refresh, sets the default button and records the initial control values. Refresh reloads
' controls only when needed, runs the post-initialise logic on the first pass only, and then
' reapplies permissions, subtitle and state. Failures in both phases go through SetAbortAndClose
' and a critical-error report, while Controller connects control events to BusinessLogic handlers.
Option Explicit On
Option Infer Off

Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Structures.CacheEvents
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace TaxSelfEmployment_US.Editor

	Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration


		''' <summary>
		''' Each collaborator is created only while still Nothing, so a repeated Initialise reuses
		''' the existing instances and their event wiring.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods


		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		''' <summary>
		''' No type is declared, so this returns Object and members used through it, such as
		''' ActiveControl and GetNextControl, are resolved at run time.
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
				Return _fields
			End Get
		End Property


		''' <summary>
		''' Compares the focused control by its Name string, not by reference to
		''' Fields.MainCancelButton, so any control named CancelButton matches.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property


		''' <summary>
		''' Resets the initialised and abort flags before anything else, so a repeated call does not
		''' inherit an earlier abort.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

			Me.SpawnParameters = spawnParameters

			IsInitialised = False
			ClearAbortAndClose()

			DialogWidth = 720
			DialogHeight = 748

			ScreenName = "TaxSelfEmployment_US.Editor"
			ScreenTitle = "US Self-Employment Income"

			' A denied user is stopped before any collaborator exists, and the Exit Sub skips the
			' critical-error report in the Finally block.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType(Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS) = PermissionType.AccessDenied Then
				AccessDenied($"User has Access Denied permission for {Common.DAL.Constants.SecurityGroup.TDO_SUBMISSIONS} Security Group", "You do not have permission to access to this screen")
				Exit Sub
			End If

			' Construction order matters because Controller's constructor reads Fields and
			' BusinessLogic to attach handlers, so both must exist before it; View comes last.
			Try
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If
				If _customMethods Is Nothing Then
					_customMethods = New CustomMethods(Me)
				End If
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If
				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If
				' Runs only after all collaborators exist, so the custom methods can reach any of
				' them through this configuration.
				_customMethods.Initialise()

			Catch ex As ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' The critical-error report fires only when a failure above set the abort flag.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		''' <summary>
		''' Applies each field's permission type together with its label's. CurrencyCodeTextBox has
		''' no label entry here, and MainCancelButton is not in this list.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.BusinessActivityAreaIDComboBox.ControlPermissions.ApplyPermissionType()
				.BusinessActivityAreaIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.BusinessNameTextBox.ControlPermissions.ApplyPermissionType()
				.BusinessNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.BusinessSqFtTextBox.ControlPermissions.ApplyPermissionType()
				.BusinessSqFtTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.ExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.HomeSqFtTextBox.ControlPermissions.ApplyPermissionType()
				.HomeSqFtTextBox_Label.ControlPermissions.ApplyPermissionType()
				.IncomeTextBox.ControlPermissions.ApplyPermissionType()
				.IncomeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.OtherBusinessActivityNameTextBox.ControlPermissions.ApplyPermissionType()
				.OtherBusinessActivityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PriorYearIncomeUSDTextBox.ControlPermissions.ApplyPermissionType()
				.PriorYearIncomeUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StartDateDatePicker.ControlPermissions.ApplyPermissionType()
				.StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.UsedHomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.UsedHomeYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.BusinessActivityIDComboBox.ControlPermissions.ApplyPermissionType()
				.BusinessActivityIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
				.FullAddressTextBox.ControlPermissions.ApplyPermissionType()
				.FullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
				
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

		Public Overrides Sub ShowScreen()

			' Global event suppression brackets the cache reset, so events raised while these
			' items are set to Nothing are ignored by handlers.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CACHEITEM = Nothing
			SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM = Nothing
			SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
			SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM = Nothing

			SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False at this point, so Refresh always reloads the controls
			' and runs PostInitialise on this first call.
			Refresh()

			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			' Initial values are captured after Refresh has filled the controls, and before the
			' screen is marked initialised.
			DataBinder.SetControlInitialValues()

			IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try

				' Controls are reloaded on the first pass, when the binder reports unsaved
				' changes, or when the screen data is invalid. Otherwise the current control
				' contents are kept.
				If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					DataBinder.RefreshControls()
				End If

				IsContentShowing = True

				' PostInitialise runs only before the first ShowScreen completes. A validation
				' message is shown and the dialog closes, while any other message is thrown and
				' handled as an abort below.
				If Not IsInitialised Then
					CustomMethodResult = CustomMethods.PostInitialise()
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

				BusinessLogic.Main_RefreshControlPermissions()

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				BusinessLogic.RefreshState()

				SelectInitialControl()

				If RENNONOR.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

			Catch ex As ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' A validation close also sets the abort state, so the IsNotValidation check keeps
				' it from being reported as a critical error.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			BusinessLogic.KeyDown(key)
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
		''' Walks the tab order recursively, skipping controls with TabStop off, and gives up after
		''' limit steps. With the default limit of 50, the 51st nested call sees currentIndex 51 and
		''' returns Nothing. Nothing is also returned when the form finds no further control.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			Else
				Dim control As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
				If control IsNot Nothing AndAlso Not control.TabStop Then
					Return GetNextControl(currentControl:=control, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
				Else
					Return control
				End If
			End If
		End Function

		''' <summary>
		''' Moves to the next or previous tab-stop control, searching nested containers and wrapping
		''' at either end.
		''' </summary>
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
		
		''' <summary>
		''' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
		''' that receives focus then has its selection reset.
		''' </summary>
		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

	End Class
	''' <summary>
	''' Immutable set of screen flags fixed at construction. Each version flag is passed separately,
	''' so nothing here ties VersionNo_GreaterThanOrEqualTo4 and VersionNo_LessThan4 together.
	''' </summary>
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasProformaData As Boolean
		Public ReadOnly Property InclSpouse_IsNo As Boolean
		Public ReadOnly Property UsedHomeYNAnswerIDComboBox_IsNotYes As Boolean
		Public ReadOnly Property VersionNo_GreaterThanOrEqualTo4 As Boolean
		Public ReadOnly Property VersionNo_LessThan4 As Boolean
		Public ReadOnly Property VersionNoEquals1 As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, UsedHomeYNAnswerIDComboBox_IsNotYes As Boolean, VersionNo_GreaterThanOrEqualTo4 As Boolean, VersionNo_LessThan4 As Boolean, VersionNoEquals1 As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasProformaData = HasProformaData
			Me.InclSpouse_IsNo = InclSpouse_IsNo
			Me.UsedHomeYNAnswerIDComboBox_IsNotYes = UsedHomeYNAnswerIDComboBox_IsNotYes
			Me.VersionNo_GreaterThanOrEqualTo4 = VersionNo_GreaterThanOrEqualTo4
			Me.VersionNo_LessThan4 = VersionNo_LessThan4
			Me.VersionNoEquals1 = VersionNoEquals1
		End Sub

	End Structure


	''' <summary>
	''' Attaches handlers only in its constructor and keeps no reference to the configuration.
	''' Because Initialise builds it only once, each handler is attached only once per
	''' configuration.
	''' </summary>
	Public Class Controller

		Public Sub New(config As Configuration)

			With config

				' Button clicks are routed to BusinessLogic. The cancel handler is wired here even
				' though the cancel button gets no permission call in ApplyInitialPermissions.
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click

				' Combo boxes react to SelectedValueChanged, text boxes to TextChanged and the
				' date picker to ValueChanged. CurrencyCodeTextBox, FullAddressTextBox and
				' PriorYearIncomeUSDTextBox get no change handler here.
				AddHandler .Fields.BusinessActivityAreaIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BusinessActivityAreaIDComboBox_SelectedValueChanged
AddHandler .Fields.BusinessNameTextBox.TextChanged, AddressOf .BusinessLogic.BusinessNameTextBox_TextChanged
AddHandler .Fields.BusinessSqFtTextBox.TextChanged, AddressOf .BusinessLogic.BusinessSqFtTextBox_TextChanged
AddHandler .Fields.ExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseYNAnswerIDComboBox_SelectedValueChanged
AddHandler .Fields.HomeSqFtTextBox.TextChanged, AddressOf .BusinessLogic.HomeSqFtTextBox_TextChanged
AddHandler .Fields.IncomeTextBox.TextChanged, AddressOf .BusinessLogic.IncomeTextBox_TextChanged
AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
AddHandler .Fields.OtherBusinessActivityNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherBusinessActivityNameTextBox_TextChanged
AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
AddHandler .Fields.UsedHomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UsedHomeYNAnswerIDComboBox_SelectedValueChanged
AddHandler .Fields.BusinessActivityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BusinessActivityIDComboBox_SelectedValueChanged

			End With

		End Sub

	End Class


End Namespace
