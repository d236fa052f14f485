Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security


Namespace TaxDependent.Editor
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the Fields class.
    ''' </summary>
    ''' <param name="configuration">The <see cref="RalnoRo.WinForms.Config.Configuration"/></param>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Create an instance of the HeaderPanelTitleLabel
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Dependent"}
        'Create an instance of the HeaderPanelSubtitleLabel
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'Create an instance of the cancel button in the main panel
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'Create an instance of the save button in the main panel
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        'Set the permissions by security group of the save button
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the delete button in the main panel
        Me.MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        'Set the permissions by security group of the delete button
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the birth date date picker on the clients tab
        Me.BirthDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "BirthDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        'Set the permissions by security group of the client birth date date picker
        Me.BirthDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the client birth date date picker
        Me.BirthDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the birth date dateePicker label on the clients tab
        Me.BirthDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Date of Birth: *"}
        'Set the permissions by security group of the client birth date date picker label
        Me.BirthDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the composite social security no. textbox on the Clients tab
        Me.CompositeSocialSecurityNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CompositeSocialSecurityNoTextBox", .MaxLength = 11, .Height = 23}
        'Set the permissions by security group of the composite social security no. textbox
        Me.CompositeSocialSecurityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the composite social security no. textbox
        Me.CompositeSocialSecurityNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the composite social security no. label on the Clients tab
        Me.CompositeSocialSecurityNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Social Security No:"}
        'Set the permissions by security group of the composite social security no. label
        Me.CompositeSocialSecurityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the contribution y/n combobox on the clients tab
        Me.ContributionYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ContributionYNAnswerIDComboBox", .Height = 23}
        'Set the permissions by security group of the contribution y/n combobox
        Me.ContributionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the contribution y/n combobox
        Me.ContributionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the contribution y/n label on the clients tab
        Me.ContributionYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "CTC Contributed min 50% Costs?:"}
        'Set the permissions by security group of the contribution y/n label
        Me.ContributionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the end date date picker on the partners tab
        Me.EndDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "EndDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        'Set the permissions by security group of the end date date picker
        Me.EndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the end date date picker
        Me.EndDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the end date label on the partners tab
        Me.EndDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "End Date:"}
        'Set the permissions by security group of the end date date picker label
        Me.EndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the first name textbox on the Clients tab
        Me.FirstNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "FirstNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        'Set the permissions by security group of the first name textbox
        Me.FirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the first name textbox
        Me.FirstNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the first name label on the Clients tab
        Me.FirstNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "First Name: *"}
        'Set the permissions by security group of the first name label
        Me.FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the FTE y/n combobox on the Clients tab
        Me.FTEYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FTEYNAnswerIDComboBox", .Height = 23}
        'Set the permissions by security group of the FTE y/n combobox
        Me.FTEYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the FTE y/n combobox
        Me.FTEYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the FTE y/n label on the Clients tab
        Me.FTEYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "In Full Time Education?:"}
        'Set the permissions by security group of the FTE y/n label
        Me.FTEYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the green card y/n combobox on the Clients tab
        Me.GreenCardYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "GreenCardYNAnswerIDComboBox", .Height = 23}
        'Set the permissions by security group of the green card y/n combobox
        Me.GreenCardYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the green card Y/N combobox
        Me.GreenCardYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the green card y/n label on the Clients tab
        Me.GreenCardYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Is a Green Card Holder?:"}
        'Set the permissions by security group of the green card y/n label
        Me.GreenCardYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the household textbox on the Clients tab
        Me.HouseholdDaysTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "HouseholdDaysTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
        'Set the permissions by security group of the household days textbox
        Me.HouseholdDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the household days textbox
        Me.HouseholdDaysTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the household days label on the Clients tab
        Me.HouseholdDaysTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Resident Days:"}
        'Set the permissions by security group of the household days label
        Me.HouseholdDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the household y/n combobox on the Clients tab
        Me.HouseholdYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "HouseholdYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
        'Set the permissions by security group of the household y/n combobox
        Me.HouseholdYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the household Y/N combobox
        Me.HouseholdYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the household y/n label on the Clients tab
        Me.HouseholdYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Household Member?: *"}
        'Set the permissions by security group of the household y/n label
        Me.HouseholdYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the last name textbox on the Clients tab
        Me.LastNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LastNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        'Set the permissions by security group of the last name textbox
        Me.LastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the last name textbox
        Me.LastNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the last name label on the Clients tab
        Me.LastNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Last Name: *"}
        'Set the permissions by security group of the last name label
        Me.LastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the middle name textbox on the Clients tab
        Me.MiddleNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "MiddleNameTextBox", .MaxLength = 25, .Height = 23}
        'Set the permissions by security group of the middle name textbox
        Me.MiddleNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the middle name textbox
        Me.MiddleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the middle name label on the Clients tab
        Me.MiddleNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Middle Name:"}
        'Set the permissions by security group of the middle name label
        Me.MiddleNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the other relationship text textbox on the Clients tab
        Me.OtherRelationshipTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherRelationshipTextTextBox", .MaxLength = 100, .Height = 23}
        'Set the permissions by security group of the Other relationship text textbox
        Me.OtherRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the Other relationship text textbox
        Me.OtherRelationshipTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the other relationship text label on the Clients tab
        Me.OtherRelationshipTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Relationship:"}
        'Set the permissions by security group of the Other relationship text label
        Me.OtherRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the start date date picker on the partners tab
        Me.StartDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "StartDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        'Set the permissions by security group of the start date date picker
        Me.StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the start date date picker
        Me.StartDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the start date label on the partners tab
        Me.StartDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Start Date:"}
        'Set the permissions by security group of the start date date picker label
        Me.StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the relationship combobox on the Clients tab
        Me.TaxRelationshipIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxRelationshipIDComboBox", .IsRequired = True, .Height = 23}
        'Set the permissions by security group of the relationship combobox
        Me.TaxRelationshipIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the relationship combobox
        Me.TaxRelationshipIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the relationship label on the Clients tab
        Me.TaxRelationshipIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Relationship: *"}
        'Set the permissions by security group of the relationship label
        Me.TaxRelationshipIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Create an instance of the US citizen y/n combobox on the Clients tab
        Me.USCitizenYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "USCitizenYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
        'Set the permissions by security group of the US citizen y/n combobox
        Me.USCitizenYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        'Set the permission type of the US citizen Y/N combobox
        Me.USCitizenYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        'Create an instance of the US citizen y/n label on the Clients tab
        Me.USCitizenYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Holds US Citizenship?: *"}
        'Set the permissions by security group of the US citizen y/n label
        Me.USCitizenYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or Sets the header panel title for the editor.
    ''' </summary>
    ''' <returns>A Label property.</returns>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Gets or Sets the header panel subtitle for the editor.
    ''' </summary>
    ''' <returns>A Label property.</returns>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Gets or Sets the header user info label for the editor.
    ''' </summary>
    ''' <returns>A Label property.</returns>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Gets or sets the AppScreenID.
    ''' </summary>
    ''' <value>The AppScreenID.</value>
    Public Property AppScreenID As Integer? = 4158

    ''' <summary>
    ''' Gets or Sets the save button in the main panel for the editor.
    ''' </summary>
    ''' <returns>A Button property.</returns>
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Gets or Sets the cancel button in the main panel for the editor.
    ''' </summary>
    ''' <returns>A cancel button property.</returns>
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Gets or Sets the delete button in the main panel for the editor.
    ''' </summary>
    ''' <returns>A delete button property.</returns>
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Gets or sets the DependentFullName value.
    ''' </summary>
    ''' <value>The dependent full name.</value>
    ''' <remarks>This value is stored in the FDLVersion config.</remarks>
    Public Property DependentFullName As String = Nothing

    ''' <summary>
    ''' Gets or sets the HasPrevYearData value.
    ''' </summary>
    ''' <value>The has prev year data boolean.</value>
    ''' <remarks>This value is stored in the FDLVersion config.</remarks>
    Public Property HasPrevYearData As Boolean? = Nothing

    ''' <summary>
    ''' Gets or sets the HasProformaData value.
    ''' </summary>
    ''' <value>The has proforma data boolean.</value>
    ''' <remarks>This value is stored in the FDLVersion config.</remarks>
    Public Property HasProformaData As Boolean? = Nothing

    ''' <summary>
    ''' Gets or sets the IsPlaceholderSocialSecurityNo value.
    ''' </summary>
    ''' <value>The is placeholder social security no boolean.</value>
    ''' <remarks>This value is stored in the FDLVersion config.</remarks>
    Public Property IsPlaceholderSocialSecurityNo As Boolean? = Nothing

    ''' <summary>
    ''' Gets or sets the value representing the TaxDependent object's primary key.
    ''' </summary>
    ''' <value>A primary key.</value>
    ''' <remarks>This value is stored in the FDLVersion config.</remarks>
    Public Property TaxDependentID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the TaxReturnID value.
    ''' </summary>
    ''' <value>The tax return identifier.</value>
    ''' <remarks>This value is stored in the FDLTaxReturn config.</remarks>
    Public Property TaxReturnID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the TaxReturnStatusID_IsFinal value.
    ''' </summary>
    ''' <value>The TaxReturnStatusID_IsFinal value.</value>
    ''' <remarks>This value is stored in the FDLTaxReturnStatus config.</remarks>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ''' <summary>
    ''' Gets or Sets the clients date of birth datepicker label on the clients tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A Label property.</returns>
    Public Property BirthDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the client's date of birth datepicker on the clients tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A DatePicker property.</returns>
    Public Property BirthDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

    ''' <summary>
    ''' Gets or Sets the Social Security No. label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A label property.</returns>
    Public Property CompositeSocialSecurityNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the CompositeSocialSecurityNo textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A textbox property.</returns>
    Public Property CompositeSocialSecurityNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or Sets the CTC Contributed min 50% Costs label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property ContributionYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the ContributionYNAnswerID combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property ContributionYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or Sets the end date datepicker label on the Partners tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A Label property.</returns>
    Public Property EndDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the end date datepicker on the Partners tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A DatePicker property.</returns>
    Public Property EndDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

    ''' <summary>
    ''' Gets or Sets the First Name label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A label property.</returns>
    Public Property FirstNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the FirstName textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A textbox property.</returns>
    Public Property FirstNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or Sets the FTE Y/N label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property FTEYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the FTEYNAnswerID combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property FTEYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or Sets the Green Card Y/N label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property GreenCardYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the GreenCardYNAnswerID combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property GreenCardYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or Sets the Resident Days label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A label property.</returns>
    Public Property HouseholdDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the HouseholdDays textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A textbox property.</returns>
    Public Property HouseholdDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

    ''' <summary>
    ''' Gets or Sets the Household Y/N label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property HouseholdYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the HouseholdYNAnswerID combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property HouseholdYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or Sets the Last Name label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A label property.</returns>
    Public Property LastNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the LastName textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A textbox property.</returns>
    Public Property LastNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or Sets the Middle Name label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A label property.</returns>
    Public Property MiddleNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the MiddleName textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <returns>A textbox property.</returns>
    Public Property MiddleNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or Sets the other relationship text label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property OtherRelationshipTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the other relationship text textbox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A textbox property.</returns>
    Public Property OtherRelationshipTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or Sets the start date datepicker label on the Partners tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A Label property.</returns>
    Public Property StartDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the start date datepicker on the Partners tab for the maintenance screen.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A DatePicker property.</returns>
    Public Property StartDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

    ''' <summary>
    ''' Gets or Sets the Relationship Combobox label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property TaxRelationshipIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the Relationship Combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property TaxRelationshipIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or Sets the US Citizen Y/N label on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLLabel configuration element.</remarks>
    ''' <returns>A label property.</returns>
    Public Property USCitizenYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or Sets the USCitizenYNAnswerID combobox on the Clients tab of the Dependent editor.
    ''' </summary>
    ''' <remarks>This is stored in the FDLControl configuration element.</remarks>
    ''' <returns>A combobox property.</returns>
    Public Property USCitizenYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


#End Region

#Region "Private Members"

    ''' <summary>
    ''' Holds the configuration given to the constructor. It is ReadOnly, so only the constructor
    ''' can assign it, and it keeps whatever reference was passed, including Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region
End Class
End Namespace
