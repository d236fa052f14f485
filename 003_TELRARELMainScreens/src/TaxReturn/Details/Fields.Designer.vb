Option Infer Off
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces


Namespace TaxReturn.Details
Partial Public Class Fields
	Implements IFields


	Private _HeaderPanelTitleLabel As Labels.Label

	Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
		Get
			Return _HeaderPanelTitleLabel
		End Get
		Set(value As Labels.Label)
			_HeaderPanelTitleLabel = value
		End Set
	End Property

	Private _HeaderPanelSubTitleLabel As Labels.Label

	Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Get
			Return _HeaderPanelSubTitleLabel
		End Get
		Set(value As Labels.Label)
			_HeaderPanelSubTitleLabel = value
		End Set
	End Property

	Private _HeaderPanelUserInfoLabel As Labels.Label

	Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
		Get
			Return _HeaderPanelUserInfoLabel
		End Get
		Set(value As Labels.Label)
			_HeaderPanelUserInfoLabel = value
		End Set
	End Property

	Private _AppScreenID As Integer?

	Public Property AppScreenID As Integer?
		Get
			Return _AppScreenID
		End Get
		Set(value As Integer?)
			_AppScreenID = value
		End Set
	End Property

	Private _Tabs As Tabs.TabStrip
	Public Property Tabs As Tabs.TabStrip
		Get
			Return _Tabs
		End Get
		Set(value As Tabs.TabStrip)
			_Tabs = value
		End Set
	End Property

	Private _MainTab As Tabs.Tab

	Public Property MainTab As Tabs.Tab
		Get
			Return _MainTab
		End Get
		Set(value As Tabs.Tab)
			_MainTab = value
		End Set
	End Property

	Private _FilingTab As Tabs.Tab

	Public Property FilingTab As Tabs.Tab
		Get
			Return _FilingTab
		End Get
		Set(value As Tabs.Tab)
			_FilingTab = value
		End Set
	End Property

	Private _TaxReturnComplexityTab As Tabs.Tab
	Public Property TaxReturnComplexityTab As Tabs.Tab
		Get
			Return _TaxReturnComplexityTab
		End Get
		Set(value As Tabs.Tab)
			_TaxReturnComplexityTab = value
		End Set
	End Property

	Private _CCHExportErrorTab As Tabs.Tab

	Public Property CCHExportErrorTab As Tabs.Tab
		Get
			Return _CCHExportErrorTab
		End Get
		Set(value As Tabs.Tab)
			_CCHExportErrorTab = value
		End Set
	End Property

	Private _TaxReturn_WinScreenTab As Tabs.Tab

	Public Property TaxReturn_WinScreenTab As Tabs.Tab
		Get
			Return _TaxReturn_WinScreenTab
		End Get
		Set(value As Tabs.Tab)
			_TaxReturn_WinScreenTab = value
		End Set
	End Property

	Private _MainSaveButton As Buttons.Button
	Public Property MainSaveButton As Buttons.Button
		Get
			Return _MainSaveButton
		End Get
		Set(value As Buttons.Button)
			_MainSaveButton = value
		End Set
	End Property

	Private _MainCancelButton As Buttons.Button
	Public Property MainCancelButton As Buttons.Button
		Get
			Return _MainCancelButton
		End Get
		Set(value As Buttons.Button)
			_MainCancelButton = value
		End Set
	End Property

	Private _FilingSaveButton As Buttons.Button
	Public Property FilingSaveButton As Buttons.Button
		Get
			Return _FilingSaveButton
		End Get
		Set(value As Buttons.Button)
			_FilingSaveButton = value
		End Set
	End Property

	Private _FilingCancelButton As Buttons.Button
	Public Property FilingCancelButton As Buttons.Button
		Get
			Return _FilingCancelButton
		End Get
		Set(value As Buttons.Button)
			_FilingCancelButton = value
		End Set
	End Property

	Private _TaxReturnComplexitySaveButton As Buttons.Button
	Public Property TaxReturnComplexitySaveButton As Buttons.Button
		Get
			Return _TaxReturnComplexitySaveButton
		End Get
		Set(value As Buttons.Button)
			_TaxReturnComplexitySaveButton = value
		End Set
	End Property

	Private _TaxReturnComplexityCancelButton As Buttons.Button
	Public Property TaxReturnComplexityCancelButton As Buttons.Button
		Get
			Return _TaxReturnComplexityCancelButton
		End Get
		Set(value As Buttons.Button)
			_TaxReturnComplexityCancelButton = value
		End Set
	End Property


	Private _DeleteButton As Buttons.Button
	Public Property DeleteButton As Buttons.Button
		Get
			Return _DeleteButton
		End Get
		Set(value As Buttons.Button)
			_DeleteButton = value
		End Set
	End Property

	Private _ConfirmButton As Buttons.Button
	Public Property ConfirmButton As Buttons.Button
		Get
			Return _ConfirmButton
		End Get
		Set(value As Buttons.Button)
			_ConfirmButton = value
		End Set
	End Property

	Private _CompleteButton As Buttons.Button
	Public Property CompleteButton As Buttons.Button
		Get
			Return _CompleteButton
		End Get
		Set(value As Buttons.Button)
			_CompleteButton = value
		End Set
	End Property

	Private _CancelTaxReturnButton As Buttons.Button
	Public Property CancelTaxReturnButton As Buttons.Button
		Get
			Return _CancelTaxReturnButton
		End Get
		Set(value As Buttons.Button)
			_CancelTaxReturnButton = value
		End Set
	End Property

	Private _EditTaxReturnFileButton As Buttons.Button
	Public Property EditTaxReturnFileButton As Buttons.Button
		Get
			Return _EditTaxReturnFileButton
		End Get
		Set(value As Buttons.Button)
			_EditTaxReturnFileButton = value
		End Set
	End Property

	Private _ViewChangeLogButton As Buttons.Button
	Public Property ViewChangeLogButton As Buttons.Button
		Get
			Return _ViewChangeLogButton
		End Get
		Set(value As Buttons.Button)
			_ViewChangeLogButton = value
		End Set
	End Property

	Private _ViewProjectButton As Buttons.Button
	Public Property ViewProjectButton As Buttons.Button
		Get
			Return _ViewProjectButton
		End Get
		Set(value As Buttons.Button)
			_ViewProjectButton = value
		End Set
	End Property

	Private _ExportFrontloadChecklistButton As Buttons.Button
	Public Property ExportFrontloadChecklistButton As Buttons.Button
		Get
			Return _ExportFrontloadChecklistButton
		End Get
		Set(value As Buttons.Button)
			_ExportFrontloadChecklistButton = value
		End Set
	End Property

	Private _Main_MarkAsReadyToSendToCCHButton As Buttons.Button

	Public Property Main_MarkAsReadyToSendToCCHButton As Buttons.Button
		Get
			Return _Main_MarkAsReadyToSendToCCHButton
		End Get
		Set(value As Buttons.Button)
			_Main_MarkAsReadyToSendToCCHButton = value
		End Set
	End Property

	Private _Main_EditClientButton As Buttons.Button

	Public Property Main_EditClientButton As Buttons.Button
		Get
			Return _Main_EditClientButton
		End Get
		Set(value As Buttons.Button)
			_Main_EditClientButton = value
		End Set
	End Property


	Private _Main_ResetCCHExportStatusButton As Buttons.Button

	Public Property Main_ResetCCHExportStatusButton As Buttons.Button
		Get
			Return _Main_ResetCCHExportStatusButton
		End Get
		Set(value As Buttons.Button)
			_Main_ResetCCHExportStatusButton = value
		End Set
	End Property

	Private _TaxReturnComplexity_TaxReturnComplexity_RefreshButton As Buttons.Button
	Public Property TaxReturnComplexity_TaxReturnComplexity_RefreshButton As Buttons.Button
		Get
			Return _TaxReturnComplexity_TaxReturnComplexity_RefreshButton
		End Get
		Set(value As Buttons.Button)
			_TaxReturnComplexity_TaxReturnComplexity_RefreshButton = value
		End Set
	End Property

	Private _TaxReturn_WinScreen_QuestionIDFilterComboBox As ComboBoxes.ComboBox
	Public Property TaxReturn_WinScreen_QuestionIDFilterComboBox As ComboBoxes.ComboBox
		Get
			Return _TaxReturn_WinScreen_QuestionIDFilterComboBox
		End Get
		Set(value As ComboBoxes.ComboBox)
			_TaxReturn_WinScreen_QuestionIDFilterComboBox = value
		End Set
	End Property

	Private _TaxReturn_WinScreen_QuestionIDFilterComboBox_Label As Labels.Label
	Public Property TaxReturn_WinScreen_QuestionIDFilterComboBox_Label As Labels.Label
		Get
			Return _TaxReturn_WinScreen_QuestionIDFilterComboBox_Label
		End Get
		Set(value As Labels.Label)
			_TaxReturn_WinScreen_QuestionIDFilterComboBox_Label = value
		End Set
	End Property

	Private _CCHExportStatusID_HasNoError As Boolean?

	Public Property CCHExportStatusID_HasNoError As Boolean?
		Get
			Return _CCHExportStatusID_HasNoError
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_HasNoError = value
		End Set
	End Property

	Private _CCHExportStatusID_IsAllExportSuccess As Boolean?

	Public Property CCHExportStatusID_IsAllExportSuccess As Boolean?
		Get
			Return _CCHExportStatusID_IsAllExportSuccess
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_IsAllExportSuccess = value
		End Set
	End Property

	Private _CCHExportStatusID_IsExportFailed As Boolean?

	Public Property CCHExportStatusID_IsExportFailed As Boolean?
		Get
			Return _CCHExportStatusID_IsExportFailed
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_IsExportFailed = value
		End Set
	End Property

	Private _CCHExportStatusID_IsExportSuccess As Boolean?

	Public Property CCHExportStatusID_IsExportSuccess As Boolean?
		Get
			Return _CCHExportStatusID_IsExportSuccess
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_IsExportSuccess = value
		End Set
	End Property

	Private _CCHExportStatusID_IsExportWithWarning As Boolean?

	Public Property CCHExportStatusID_IsExportWithWarning As Boolean?
		Get
			Return _CCHExportStatusID_IsExportWithWarning
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_IsExportWithWarning = value
		End Set
	End Property

	Private _CCHExportStatusID_IsReadyToSendToCCH As Boolean?

	Public Property CCHExportStatusID_IsReadyToSendToCCH As Boolean?
		Get
			Return _CCHExportStatusID_IsReadyToSendToCCH
		End Get
		Set(value As Boolean?)
			_CCHExportStatusID_IsReadyToSendToCCH = value
		End Set
	End Property

	Private _CCHExportTrafficLightID As Integer?

	Public Property CCHExportTrafficLightID As Integer?
		Get
			Return _CCHExportTrafficLightID
		End Get
		Set(value As Integer?)
			_CCHExportTrafficLightID = value
		End Set
	End Property

	Private _ClientID As Integer?

	Public Property ClientID As Integer?
		Get
			Return _ClientID
		End Get
		Set(value As Integer?)
			_ClientID = value
		End Set
	End Property

	Private _ClientRef As String

	Public Property ClientRef As String
		Get
			Return _ClientRef
		End Get
		Set(value As String)
			_ClientRef = value
		End Set
	End Property

	Private _HasNoMaritalStatus As Boolean?

	Public Property HasNoMaritalStatus As Boolean?
		Get
			Return _HasNoMaritalStatus
		End Get
		Set(value As Boolean?)
			_HasNoMaritalStatus = value
		End Set
	End Property

	Private _HasNotExportProjectLastYear As Boolean?

	Public Property HasNotExportProjectLastYear As Boolean?
		Get
			Return _HasNotExportProjectLastYear
		End Get
		Set(value As Boolean?)
			_HasNotExportProjectLastYear = value
		End Set
	End Property

	Private _HasProformaData As Boolean?

	Public Property HasProformaData As Boolean?
		Get
			Return _HasProformaData
		End Get
		Set(value As Boolean?)
			_HasProformaData = value
		End Set
	End Property

	Private _IsCancelled As Boolean?

	Public Property IsCancelled As Boolean?
		Get
			Return _IsCancelled
		End Get
		Set(value As Boolean?)
			_IsCancelled = value
		End Set
	End Property

	Private _IsClientSentToCCH As Boolean?

	Public Property IsClientSentToCCH As Boolean?
		Get
			Return _IsClientSentToCCH
		End Get
		Set(value As Boolean?)
			_IsClientSentToCCH = value
		End Set
	End Property

	Private _IsComplete As Boolean?

	Public Property IsComplete As Boolean?
		Get
			Return _IsComplete
		End Get
		Set(value As Boolean?)
			_IsComplete = value
		End Set
	End Property

	Private _IsConfirmed As Boolean?

	Public Property IsConfirmed As Boolean?
		Get
			Return _IsConfirmed
		End Get
		Set(value As Boolean?)
			_IsConfirmed = value
		End Set
	End Property

	Private _IsNotCancelled As Boolean?

	Public Property IsNotCancelled As Boolean?
		Get
			Return _IsNotCancelled
		End Get
		Set(value As Boolean?)
			_IsNotCancelled = value
		End Set
	End Property

	Private _IsNotComplete As Boolean?

	Public Property IsNotComplete As Boolean?
		Get
			Return _IsNotComplete
		End Get
		Set(value As Boolean?)
			_IsNotComplete = value
		End Set
	End Property

	Private _IsNotConfirmed As Boolean?

	Public Property IsNotConfirmed As Boolean?
		Get
			Return _IsNotConfirmed
		End Get
		Set(value As Boolean?)
			_IsNotConfirmed = value
		End Set
	End Property

	Private _IsNotReadyToSendToCCH As Boolean?

	Public Property IsNotReadyToSendToCCH As Boolean?
		Get
			Return _IsNotReadyToSendToCCH
		End Get
		Set(value As Boolean?)
			_IsNotReadyToSendToCCH = value
		End Set
	End Property

	Private _IsNotValidNationality As Boolean?

	Public Property IsNotValidNationality As Boolean?
		Get
			Return _IsNotValidNationality
		End Get
		Set(value As Boolean?)
			_IsNotValidNationality = value
		End Set
	End Property

	Private _IsTrainingOffice As Boolean?

	Public Property IsTrainingOffice As Boolean?
		Get
			Return _IsTrainingOffice
		End Get
		Set(value As Boolean?)
			_IsTrainingOffice = value
		End Set
	End Property

	Private _TaxReturnID As Integer?

	Public Property TaxReturnID As Integer?
		Get
			Return _TaxReturnID
		End Get
		Set(value As Integer?)
			_TaxReturnID = value
		End Set
	End Property

	Private _TaxReturnShortName As String

	Public Property TaxReturnShortName As String
		Get
			Return _TaxReturnShortName
		End Get
		Set(value As String)
			_TaxReturnShortName = value
		End Set
	End Property


	Private _TaxReturnStatusID_IsCancelled As Boolean?

	Public Property TaxReturnStatusID_IsCancelled As Boolean?
		Get
			Return _TaxReturnStatusID_IsCancelled
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsCancelled = value
		End Set
	End Property


	Private _TaxReturnStatusID_IsComplete As Boolean?

	Public Property TaxReturnStatusID_IsComplete As Boolean?
		Get
			Return _TaxReturnStatusID_IsComplete
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsComplete = value
		End Set
	End Property


	Private _TaxReturnStatusID_IsFFEligibilityReview As Boolean?

	Public Property TaxReturnStatusID_IsFFEligibilityReview As Boolean?
		Get
			Return _TaxReturnStatusID_IsFFEligibilityReview
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsFFEligibilityReview = value
		End Set
	End Property

	Private _TaxReturnStatusID_IsFrontLoadReviewPassed As Boolean?

	Public Property TaxReturnStatusID_IsFrontLoadReviewPassed As Boolean?
		Get
			Return _TaxReturnStatusID_IsFrontLoadReviewPassed
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsFrontLoadReviewPassed = value
		End Set
	End Property

	Private _TaxReturnStatusID_IsFrontLoadReviewRequired As Boolean?

	Public Property TaxReturnStatusID_IsFrontLoadReviewRequired As Boolean?
		Get
			Return _TaxReturnStatusID_IsFrontLoadReviewRequired
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsFrontLoadReviewRequired = value
		End Set
	End Property

	Private _TaxReturnStatusID_IsInFrontLoadReview As Boolean?

	Public Property TaxReturnStatusID_IsInFrontLoadReview As Boolean?
		Get
			Return _TaxReturnStatusID_IsInFrontLoadReview
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsInFrontLoadReview = value
		End Set
	End Property
	Private _TaxReturnStatusID_IsOpen As Boolean?

	Public Property TaxReturnStatusID_IsOpen As Boolean?
		Get
			Return _TaxReturnStatusID_IsOpen
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsOpen = value
		End Set
	End Property

	Private _TaxReturnStatusID_IsProformaPending As Boolean?

	Public Property TaxReturnStatusID_IsProformaPending As Boolean?
		Get
			Return _TaxReturnStatusID_IsProformaPending
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsProformaPending = value
		End Set
	End Property

	Private _TaxReturnStatusID_IsRejected As Boolean?

	Public Property TaxReturnStatusID_IsRejected As Boolean?
		Get
			Return _TaxReturnStatusID_IsRejected
		End Get
		Set(value As Boolean?)
			_TaxReturnStatusID_IsRejected = value
		End Set
	End Property
	Private _TrafficLightID As Integer?

	Public Property TrafficLightID As Integer?
		Get
			Return _TrafficLightID
		End Get
		Set(value As Integer?)
			_TrafficLightID = value
		End Set
	End Property

	Private _PrevProjectComplexityID As Integer?

	Public Property PrevProjectComplexityID As Integer?
		Get
			Return _PrevProjectComplexityID
		End Get
		Set(value As Integer?)
			_PrevProjectComplexityID = value
		End Set
	End Property

	Private _ProjectComplexityID As Integer?

	Public Property ProjectComplexityID As Integer?
		Get
			Return _ProjectComplexityID
		End Get
		Set(value As Integer?)
			_ProjectComplexityID = value
		End Set
	End Property

	Private _TaxPayer_Label As Labels.Label
	Public Property TaxPayer_Label As Labels.Label
		Get
			Return _TaxPayer_Label
		End Get
		Set(value As Labels.Label)
			_TaxPayer_Label = value
		End Set
	End Property

	Private _Spouse_Label As Labels.Label

	Public Property Spouse_Label As Labels.Label
		Get
			Return _Spouse_Label
		End Get
		Set(value As Labels.Label)
			_Spouse_Label = value
		End Set
	End Property

	Private _AddedDateTimeTextBox_Label As Labels.Label

	Public Property AddedDateTimeTextBox_Label As Labels.Label
		Get
			Return _AddedDateTimeTextBox_Label
		End Get
		Set(value As Labels.Label)
			_AddedDateTimeTextBox_Label = value
		End Set
	End Property

	Private _AddedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of Date?)

	Public Property AddedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of Date?)
		Get
			Return _AddedDateTimeTextBox
		End Get
		Set(value As TextBoxes.MaskedDateTimeTextBox(Of Date?))
			_AddedDateTimeTextBox = value
		End Set
	End Property

	Private _AdminUserDisplayNameTextBox_Label As Labels.Label

	Public Property AdminUserDisplayNameTextBox_Label As Labels.Label
		Get
			Return _AdminUserDisplayNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_AdminUserDisplayNameTextBox_Label = value
		End Set
	End Property

	Private _AdminUserDisplayNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property AdminUserDisplayNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _AdminUserDisplayNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_AdminUserDisplayNameTextBox = value
		End Set
	End Property

	Private _CalcFFEligibilityReviewStatusNameTextBox_Label As Labels.Label

	Public Property CalcFFEligibilityReviewStatusNameTextBox_Label As Labels.Label
		Get
			Return _CalcFFEligibilityReviewStatusNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CalcFFEligibilityReviewStatusNameTextBox_Label = value
		End Set
	End Property

	Private _CalcFFEligibilityReviewStatusNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CalcFFEligibilityReviewStatusNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CalcFFEligibilityReviewStatusNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CalcFFEligibilityReviewStatusNameTextBox = value
		End Set
	End Property

	Private _CalcFrontLoadReviewStatusNameTextBox_Label As Labels.Label

	Public Property CalcFrontLoadReviewStatusNameTextBox_Label As Labels.Label
		Get
			Return _CalcFrontLoadReviewStatusNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CalcFrontLoadReviewStatusNameTextBox_Label = value
		End Set
	End Property

	Private _CalcFrontLoadReviewStatusNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CalcFrontLoadReviewStatusNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CalcFrontLoadReviewStatusNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CalcFrontLoadReviewStatusNameTextBox = value
		End Set
	End Property

	Private _CCHBusinessUnitNameTextBox_Label As Labels.Label

	Public Property CCHBusinessUnitNameTextBox_Label As Labels.Label
		Get
			Return _CCHBusinessUnitNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHBusinessUnitNameTextBox_Label = value
		End Set
	End Property

	Private _CCHBusinessUnitNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHBusinessUnitNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHBusinessUnitNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHBusinessUnitNameTextBox = value
		End Set
	End Property

	Private _CCHConfigurationSetNameTextBox_Label As Labels.Label

	Public Property CCHConfigurationSetNameTextBox_Label As Labels.Label
		Get
			Return _CCHConfigurationSetNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHConfigurationSetNameTextBox_Label = value
		End Set
	End Property

	Private _CCHConfigurationSetNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHConfigurationSetNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHConfigurationSetNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHConfigurationSetNameTextBox = value
		End Set
	End Property

	Private _CCHExportStatusNameTextBox_Label As Labels.Label

	Public Property CCHExportStatusNameTextBox_Label As Labels.Label
		Get
			Return _CCHExportStatusNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHExportStatusNameTextBox_Label = value
		End Set
	End Property

	Private _CCHExportStatusNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHExportStatusNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHExportStatusNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHExportStatusNameTextBox = value
		End Set
	End Property

	Private _CCHOfficeNameTextBox_Label As Labels.Label

	Public Property CCHOfficeNameTextBox_Label As Labels.Label
		Get
			Return _CCHOfficeNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHOfficeNameTextBox_Label = value
		End Set
	End Property

	Private _CCHOfficeNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHOfficeNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHOfficeNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHOfficeNameTextBox = value
		End Set
	End Property

	Private _CCHReturnGroupNameTextBox_Label As Labels.Label

	Public Property CCHReturnGroupNameTextBox_Label As Labels.Label
		Get
			Return _CCHReturnGroupNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHReturnGroupNameTextBox_Label = value
		End Set
	End Property

	Private _CCHReturnGroupNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHReturnGroupNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHReturnGroupNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHReturnGroupNameTextBox = value
		End Set
	End Property

	Private _CCHReturnIDTextBox_Label As Labels.Label

	Public Property CCHReturnIDTextBox_Label As Labels.Label
		Get
			Return _CCHReturnIDTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHReturnIDTextBox_Label = value
		End Set
	End Property

	Private _CCHReturnIDTextBox As TextBoxes.NonMaskedTextBox

	Public Property CCHReturnIDTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _CCHReturnIDTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_CCHReturnIDTextBox = value
		End Set
	End Property

	Private _CCHReturnVersionTextBox_Label As Labels.Label

	Public Property CCHReturnVersionTextBox_Label As Labels.Label
		Get
			Return _CCHReturnVersionTextBox_Label
		End Get
		Set(value As Labels.Label)
			_CCHReturnVersionTextBox_Label = value
		End Set
	End Property

	Private _CCHReturnVersionTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)

	Public Property CCHReturnVersionTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
		Get
			Return _CCHReturnVersionTextBox
		End Get
		Set(value As TextBoxes.MaskedNumericTextBox(Of Integer))
			_CCHReturnVersionTextBox = value
		End Set
	End Property

	Private _ClientFullNameTextBox_Label As Labels.Label

	Public Property ClientFullNameTextBox_Label As Labels.Label
		Get
			Return _ClientFullNameTextBox_Label
		End Get
		Set(value As Labels.Label)
			_ClientFullNameTextBox_Label = value
		End Set
	End Property

	Private _ClientFullNameTextBox As TextBoxes.NonMaskedTextBox

	Public Property ClientFullNameTextBox As TextBoxes.NonMaskedTextBox
		Get
			Return _ClientFullNameTextBox
		End Get
		Set(value As TextBoxes.NonMaskedTextBox)
			_ClientFullNameTextBox = value
		End Set
	End Property

End Class
End Namespace
