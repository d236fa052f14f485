' Builds, in one constructor, the full set of controls for a client-details screen: header labels,
' two tabs joined into a tab strip, action buttons, and an input with a caption label for each
' client attribute. Each control gets a permission security group string. Each label carries the
' same group as the input it captions, and most inputs also get a design permission type of
' IsEnabled or IsReadOnly. The class has no other methods and exposes every control through public
' properties, next to a set of nullable state properties that start as Nothing. The tab strip is
' built last because it captures the tab objects that already exist.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings

Namespace Client.Details
	''' <summary>
	''' Holds ready-made controls and screen state. Only the three header labels are bound to
	''' IFields members through explicit Implements clauses; every other member is an ordinary
	''' public property.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' Kept from the constructor argument. In this class it is read only once, to set up the
		''' tab strip's key handling at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Base.Configuration

		''' <summary>
		''' Creates every control in a fixed order and ends by building the tab strip. VB runs the
		''' property initializers further down, such as AppScreenID and the Nothing defaults, before
		''' this body, so the body does not overwrite them.
		''' </summary>
		Public Sub New(configuration As Base.Configuration)
			_cfg = configuration
			' The title caption is fixed. The subtitle on the next line gets only a font and
			' colour, with no caption, so it starts blank.
			HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Client Details"}
			HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption is built once here as DisplayName, then " - ", then UserRole. If the
			' current user changes later, this label keeps the old text unless something reassigns
			' Caption. AutoSize is off, so the text is right-aligned at the top of a fixed-size
			' box rather than the box shrinking to fit the text.
			HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont, .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' The Name "Main" must match the second argument given to the TabStrip at the end of
			' the constructor, which names this tab.
			MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
			' Tagged with the same group as most basic fields. The export-error tab below uses the
			' same group.
			MainTab.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' The cancel button gets no security group and no IsDataAction flag. All other buttons
			' get a group, and all but the edit-tax-return button set IsDataAction to True.
			MainCancelButton = New  Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
			MainCancelButton.DefaultTabStop = False

			' Like Cancel, Save has DefaultTabStop set to False. Unlike Cancel, it is tagged with
			' the basic-info group and marked as a data action.
			MainSaveButton = New  Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
			MainSaveButton.DefaultTabStop = False
			MainSaveButton.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' The second tab in the strip. Its Name "CCHExportError" is distinct from "Main", so
			' the two tabs can be told apart by name.
			CCHExportErrorTab = New Tab With {.Name = "CCHExportError", .Caption = "CCH Export Errors"}
			CCHExportErrorTab.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Delete is tagged "Clients Full Info", a different group from the "Clients Basic
			' Info" used by Save. So the two buttons can be permissioned separately.
			DeleteButton = New Controls.Buttons.Button With {.Caption = "Delete Client", .Name = "Delete", .Height = 29, .IsDataAction = True}
			DeleteButton.ControlPermissions.SecurityGroup = "Clients Full Info"

			' Each of the next three buttons gets its own single-purpose security group rather
			' than one of the two client info groups.
			MarkAsReadyToSendToCCHButton = New Controls.Buttons.Button With {.Caption = "E&xport To CCH", .Name = "MarkAsReadyToSendToCCH", .Height = 29, .IsDataAction = True}
			MarkAsReadyToSendToCCHButton.ControlPermissions.SecurityGroup = "CCH Client Details Export"

			AddProjectButton = New Controls.Buttons.Button With {.Caption = "&Add Project", .Name = "AddProject", .Height = 29, .IsDataAction = True}
			AddProjectButton.ControlPermissions.SecurityGroup = "Project Add"

			' This button is shorter (23) than the other buttons (29) and has IsDataAction False,
			' the only button here that sets the flag to False.
			Main_EditTaxReturnButton = New Controls.Buttons.Button With {.Caption = ">>", .Name = "EditTaxReturn", .Height = 23, .IsDataAction = False}
			Main_EditTaxReturnButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The combo boxes for admin, company, country, office, salesperson and tax contact
			' share the "Clients Full Info" group, and each has DesignPermissionType IsEnabled.
			' Their labels carry the same group.
			AdminUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AdminUIDComboBox", .Height = 23}
			AdminUIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			' The design permission type is set only on the input. Labels in this constructor get
			' a security group but never a design permission type.
			AdminUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			AdminUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Admin:"}
			AdminUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			AffiliationIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AffiliationIDComboBox", .Height = 23}
			AffiliationIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			AffiliationIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			AffiliationIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Company:"}
			AffiliationIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			' The type parameter Date? lets the bound value be Nothing. With the standard format
			' "dd MMM yyyy", a date such as the fifth of March 1990 shows as "05 Mar 1990", with
			' the month abbreviation taken from the current culture.
			BirthDateTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "BirthDateTextBox", .Height = 23, .FormatString = "dd MMM yyyy"}
			BirthDateTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			' IsReadOnly is used here, as for the address, occupation, export-status, spouse-email
			' and last-confirmed-year fields. The editable name and reference fields use IsEnabled
			' instead.
			BirthDateTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			BirthDateTextBox_Label = New Controls.Labels.Label With {.Caption = "Date of Birth:"}
			BirthDateTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Shows export status text and is tagged IsReadOnly, like the other export-related
			' text fields.
			ClientExportStatusNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientExportStatusNameTextBox", .Height = 23}
			ClientExportStatusNameTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			ClientExportStatusNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			ClientExportStatusNameTextBox_Label = New Controls.Labels.Label With {.Caption = "CCH Export Status:"}
			ClientExportStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' MaxLength 16 limits typed input to sixteen characters.
			ClientRefTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientRefTextBox", .Height = 23, .MaxLength = 16}
			ClientRefTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			ClientRefTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			ClientRefTextBox_Label = New Controls.Labels.Label With {.Caption = "Client ID:"}
			ClientRefTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Uses its own "Client Email Address" group rather than the basic-info group used by
			' the spouse email field further down. MaxLength is 50.
			CompositeEmailAddressTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CompositeEmailAddressTextBox", .Height = 23, .MaxLength = 50}
			CompositeEmailAddressTextBox.ControlPermissions.SecurityGroup = "Client Email Address"
			CompositeEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			CompositeEmailAddressTextBox_Label = New Controls.Labels.Label With {.Caption = "Taxpayer Email Address:"}
			CompositeEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Client Email Address"

			' Has its own security group, separate from the general client groups. MaxLength 11
			' fits a nine-digit number written with two dashes, for example "123-45-6789" is
			' exactly 11 characters.
			CompositeSocialSecurityNoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CompositeSocialSecurityNoTextBox", .Height = 23, .MaxLength = 11}
			CompositeSocialSecurityNoTextBox.ControlPermissions.SecurityGroup = "Client Social Security Number"
			CompositeSocialSecurityNoTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			CompositeSocialSecurityNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Social Security No:"}
			CompositeSocialSecurityNoTextBox_Label.ControlPermissions.SecurityGroup = "Client Social Security Number"

			' IsMultiLine is set while Height stays 23, the same height as the single-line inputs.
			CorrespondenceFullAddressTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CorrespondenceFullAddressTextBox", .Height = 23, .IsMultiLine = True}
			CorrespondenceFullAddressTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			CorrespondenceFullAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			CorrespondenceFullAddressTextBox_Label = New Controls.Labels.Label With {.Caption = "Correspondence Address:"}
			CorrespondenceFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			CurrentCountryIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "CurrentCountryIDComboBox", .Height = 23}
			CurrentCountryIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			CurrentCountryIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			CurrentCountryIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Country of Residence:"}
			CurrentCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			' First name, last name and office are the only inputs with IsRequired True. Each of
			' their label captions ends in " *", so keep the flag and the caption in step when
			' changing either.
			FirstNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "FirstNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
			FirstNameTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			FirstNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			FirstNameTextBox_Label = New Controls.Labels.Label With {.Caption = "First Name: *"}
			FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' The four check boxes are created the same way. Only the reminder-email box uses its
			' own group; the other three use "Clients Basic Info".
			HasTaxReturnReminderCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "HasTaxReturnReminderCheckBox", .Height = 23}
			HasTaxReturnReminderCheckBox.ControlPermissions.SecurityGroup = "Client TDO Reminder Emails"
			HasTaxReturnReminderCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			HasTaxReturnReminderCheckBox_Label = New Controls.Labels.Label With {.Caption = "TDO Reminder Emails?:"}
			HasTaxReturnReminderCheckBox_Label.ControlPermissions.SecurityGroup = "Client TDO Reminder Emails"

			HasTwoFactorCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "HasTwoFactorCheckBox", .Height = 23}
			HasTwoFactorCheckBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			HasTwoFactorCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			HasTwoFactorCheckBox_Label = New Controls.Labels.Label With {.Caption = "Two Factor Authentication?:"}
			HasTwoFactorCheckBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			HasUserCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "HasUserCheckBox", .Height = 23}
			HasUserCheckBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			HasUserCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			HasUserCheckBox_Label = New Controls.Labels.Label With {.Caption = "Web User?:"}
			HasUserCheckBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			IsActiveCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
			IsActiveCheckBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			IsActiveCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			IsActiveCheckBox_Label = New Controls.Labels.Label With {.Caption = "Active?:"}
			IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Unlike the birth date, the type parameter is a non-nullable Integer. The standard
			' "d0" format pads to zero minimum digits and adds no group separators, so 2019 shows
			' as "2019", not "2,019".
			LastConfirmedTaxYearTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "LastConfirmedTaxYearTextBox", .Height = 23, .FormatString = "d0"}
			LastConfirmedTaxYearTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			LastConfirmedTaxYearTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			LastConfirmedTaxYearTextBox_Label = New Controls.Labels.Label With {.Caption = "Last Submitted TDO:"}
			LastConfirmedTaxYearTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			LastNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "LastNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
			LastNameTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			LastNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			LastNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Last Name: *"}
			LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' MaxLength is 25 here, half the 50 allowed for first and last name.
			MiddleNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "MiddleNameTextBox", .Height = 23, .MaxLength = 25}
			MiddleNameTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			MiddleNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			MiddleNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Middle Name:"}
			MiddleNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Occupation has no MaxLength, like the read-only address, spouse-email and CCH text
			' fields.
			OccupationTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "OccupationTextBox", .Height = 23}
			OccupationTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			OccupationTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			OccupationTextBox_Label = New Controls.Labels.Label With {.Caption = "Occupation:"}
			OccupationTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' The only combo box marked IsRequired; its caption carries the matching " *".
			OfficeIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "OfficeIDComboBox", .IsRequired = True, .Height = 23}
			OfficeIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			OfficeIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			OfficeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Office: *"}
			OfficeIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			' No caption label is created for this combo box. The phone number label a few lines
			' down is the only label in this phone block.
			PhoneCodeCountryIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "PhoneCodeCountryIDComboBox", .Height = 23}
			PhoneCodeCountryIDComboBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			PhoneCodeCountryIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			' MaxLength 14 limits the phone number as typed, separately from the code chosen in
			' the combo box above.
			PhoneNoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "PhoneNoTextBox", .Height = 23, .MaxLength = 14}
			PhoneNoTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			PhoneNoTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			PhoneNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Phone No:"}
			PhoneNoTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Built the same way as the correspondence address: multi-line, height 23, read-only
			' design permission, basic-info group.
			ResidentialFullAddressTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ResidentialFullAddressTextBox", .Height = 23, .IsMultiLine = True}
			ResidentialFullAddressTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			ResidentialFullAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			ResidentialFullAddressTextBox_Label = New Controls.Labels.Label With {.Caption = "Residential Address:"}
			ResidentialFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			SalesPersonUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "SalesPersonUIDComboBox", .Height = 23}
			SalesPersonUIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			SalesPersonUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			SalesPersonUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Salesperson:"}
			SalesPersonUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			' Holds text about the last export and is read-only, like the export status field
			' above.
			SentToCCHTextTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "SentToCCHTextTextBox", .Height = 23}
			SentToCCHTextTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			SentToCCHTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			SentToCCHTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Last Exported To CCH:"}
			SentToCCHTextTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Unlike the taxpayer email, this field stays in the basic-info group, is IsReadOnly,
			' and has no MaxLength.
			SpouseEmailAddressTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "SpouseEmailAddressTextBox", .Height = 23}
			SpouseEmailAddressTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			SpouseEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly
			SpouseEmailAddressTextBox_Label = New Controls.Labels.Label With {.Caption = "Spouse Email Address:"}
			SpouseEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients Basic Info"

			' Last of the "Clients Full Info" combo boxes, set up like the admin and salesperson
			' boxes.
			TaxContactUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "TaxContactUIDComboBox", .Height = 23}
			TaxContactUIDComboBox.ControlPermissions.SecurityGroup = "Clients Full Info"
			TaxContactUIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsEnabled
			TaxContactUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Tax Contact / Coordinator:"}
			TaxContactUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients Full Info"

			' A multi-line, read-only field with no label of its own, created after all labelled
			' fields.
			CCHResponseTextTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CCHResponseTextTextBox", .Height = 23, .IsMultiLine = True}
			CCHResponseTextTextBox.ControlPermissions.SecurityGroup = "Clients Basic Info"
			CCHResponseTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.IsReadOnly

			' Must run after MainTab and CCHExportErrorTab are assigned. The list is built from
			' their current references, so creating the strip earlier would put Nothing into it.
			' The tabs appear in list order, Main first, and "Main" selects the tab whose Name is
			' "Main".
			Tabs = New TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab, CCHExportErrorTab}), "Main")
			' The stored configuration is passed only here, once the strip holds both tabs.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' These three header properties are assigned at the start of the constructor, so they are
		''' never Nothing once construction finishes.
		''' </summary>
		Public Property HeaderPanelTitleLabel As  Controls.Labels.Label _
			Implements Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As  Controls.Labels.Label _
		Implements Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As  Controls.Labels.Label _
		Implements Interfaces.IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Initialized to 4175 for every instance. As a nullable Integer it can be set to Nothing
		''' afterwards.
		''' </summary>
		Public Property AppScreenID As Integer? = 4175

		''' <summary>
		''' The strip and both tab properties are public and settable. Replacing MainTab after
		''' construction does not change the list already inside Tabs.
		''' </summary>
		Public Property Tabs As TabStrip
		Public Property MainTab As Tab
		Public Property CCHExportErrorTab As Tab

		Public Property MainSaveButton As  Controls.Buttons.Button
		Public Property MainCancelButton As  Controls.Buttons.Button
		Public Property DeleteButton As  Controls.Buttons.Button
		Public Property MarkAsReadyToSendToCCHButton As  Controls.Buttons.Button
		Public Property AddProjectButton As  Controls.Buttons.Button
		Public Property Main_EditTaxReturnButton As  Controls.Buttons.Button
		''' <summary>
		''' Every property from here to TrafficLightID starts as Nothing and is never assigned
		''' inside this class. For the Boolean? ones, Nothing is a third state distinct from False
		''' until some caller sets a value.
		''' </summary>
		Public Property ClientExportStatusID_IsDuplicateSSN As Boolean? = Nothing
		Public Property ClientExportStatusID_IsNotVerified As Boolean? = Nothing
		''' <summary>
		''' Stays Nothing until a caller assigns it. Nothing else in this class reads or sets it.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property ClientName As String = Nothing
		Public Property HasNameMismatch As Boolean? = Nothing
		Public Property IsNotCCHFailure As Boolean? = Nothing
		Public Property IsReadyToSendToCCH As Boolean? = Nothing
		Public Property IsSentToCCH As Boolean? = Nothing
		Public Property IsTrainingOffice As Boolean? = Nothing
		Public Property IsWebUser As Boolean? = Nothing
		Public Property LastConfirmedTaxReturnID As Integer? = Nothing
		''' <summary>
		''' The three Prev-prefixed properties mirror the email, web-user and office inputs by type.
		''' They are plain storage, and the class never copies values into them.
		''' </summary>
		Public Property PrevEmailAddress As String = Nothing
		Public Property PrevHasUser As Boolean? = Nothing
		Public Property PrevOfficeID As Integer? = Nothing
		Public Property TrafficLightID As Integer? = Nothing

		''' <summary>
		''' Each input from here down is paired with a "_Label" property holding its caption
		''' control. All of them are assigned in the constructor.
		''' </summary>
		Public Property AdminUIDComboBox_Label As  Controls.Labels.Label
		Public Property AdminUIDComboBox As  Controls.ComboBoxes.ComboBox
		Public Property AffiliationIDComboBox_Label As  Controls.Labels.Label
		Public Property AffiliationIDComboBox As  Controls.ComboBoxes.ComboBox
		Public Property BirthDateTextBox_Label As  Controls.Labels.Label
		''' <summary>
		''' Declared with the same Date? type parameter used at construction; a different type
		''' argument would not compile against the assignment above.
		''' </summary>
		Public Property BirthDateTextBox As  Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
		Public Property ClientExportStatusNameTextBox_Label As  Controls.Labels.Label
		Public Property ClientExportStatusNameTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property ClientRefTextBox_Label As  Controls.Labels.Label
		Public Property ClientRefTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property CompositeEmailAddressTextBox_Label As  Controls.Labels.Label
		Public Property CompositeEmailAddressTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property CompositeSocialSecurityNoTextBox_Label As  Controls.Labels.Label
		Public Property CompositeSocialSecurityNoTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property CorrespondenceFullAddressTextBox_Label As  Controls.Labels.Label
		Public Property CorrespondenceFullAddressTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property CurrentCountryIDComboBox_Label As  Controls.Labels.Label
		Public Property CurrentCountryIDComboBox As  Controls.ComboBoxes.ComboBox
		Public Property FirstNameTextBox_Label As  Controls.Labels.Label
		Public Property FirstNameTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property HasTaxReturnReminderCheckBox_Label As  Controls.Labels.Label
		Public Property HasTaxReturnReminderCheckBox As  Controls.CheckBoxes.CheckBox
		Public Property HasTwoFactorCheckBox_Label As  Controls.Labels.Label
		Public Property HasTwoFactorCheckBox As  Controls.CheckBoxes.CheckBox
		Public Property HasUserCheckBox_Label As  Controls.Labels.Label
		Public Property HasUserCheckBox As  Controls.CheckBoxes.CheckBox
		Public Property IsActiveCheckBox_Label As  Controls.Labels.Label
		Public Property IsActiveCheckBox As  Controls.CheckBoxes.CheckBox
		Public Property LastConfirmedTaxYearTextBox_Label As  Controls.Labels.Label
		''' <summary>
		''' Must stay MaskedNumericTextBox(Of Integer) to match the object created in the
		''' constructor.
		''' </summary>
		Public Property LastConfirmedTaxYearTextBox As  Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property LastNameTextBox_Label As  Controls.Labels.Label
		Public Property LastNameTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property MiddleNameTextBox_Label As  Controls.Labels.Label
		Public Property MiddleNameTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property OccupationTextBox_Label As  Controls.Labels.Label
		Public Property OccupationTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property OfficeIDComboBox_Label As  Controls.Labels.Label
		Public Property OfficeIDComboBox As  Controls.ComboBoxes.ComboBox
		''' <summary>
		''' The only combo box without a matching "_Label" property.
		''' </summary>
		Public Property PhoneCodeCountryIDComboBox As  Controls.ComboBoxes.ComboBox
		Public Property PhoneNoTextBox_Label As  Controls.Labels.Label
		Public Property PhoneNoTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property ResidentialFullAddressTextBox_Label As  Controls.Labels.Label
		Public Property ResidentialFullAddressTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property SalesPersonUIDComboBox_Label As  Controls.Labels.Label
		Public Property SalesPersonUIDComboBox As  Controls.ComboBoxes.ComboBox
		Public Property SentToCCHTextTextBox_Label As  Controls.Labels.Label
		Public Property SentToCCHTextTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property SpouseEmailAddressTextBox_Label As  Controls.Labels.Label
		Public Property SpouseEmailAddressTextBox As  Controls.TextBoxes.NonMaskedTextBox
		Public Property TaxContactUIDComboBox_Label As  Controls.Labels.Label
		Public Property TaxContactUIDComboBox As  Controls.ComboBoxes.ComboBox
		''' <summary>
		''' Like the phone-code combo box, this field has no "_Label" companion property.
		''' </summary>
		Public Property CCHResponseTextTextBox As  Controls.TextBoxes.NonMaskedTextBox
	End Class
End Namespace
