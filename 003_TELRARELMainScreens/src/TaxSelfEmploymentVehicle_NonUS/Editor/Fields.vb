' Builds the controls for an editor of non-US self-employment vehicle records: header labels,
' Close/Save/Delete buttons, and required inputs for business, commuting and personal mileage, car
' service date and self-employment business, plus an optional vehicle name. The constructor
' creates and configures every control in one pass and stores each in a public property, so the
' form that uses this class reads finished controls rather than building them. Save, Delete, every
' input and every input label share one security group. Record identifiers and proforma flags
' start as Nothing and are set outside the constructor.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
    Public Class Fields : Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Builds each input with the same recipe: the control (name, IsRequired, bounds, format,
        ''' height 23), its SecurityGroup and DesignPermissionType, then a label that gets only the
        ''' SecurityGroup. A new field should follow the same steps so it matches the others.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title caption is fixed here, while the subtitle gets only a font and colour.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Non-US Self-Employment Vehicle"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            ' All three buttons use height 29 and DefaultTabStop False. Close is the only one
            ' given a Name and the only one given no SecurityGroup.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Save and Delete use the same group string as the inputs, so changing the group means
            ' changing it on every control in this constructor.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MinValue 0 rules out negative counts, and MaxValue 2,000,000,000 sits below
            ' Integer.MaxValue (2,147,483,647), so the range fits the Integer type argument.
            ' Format "n0" shows whole numbers with group separators, so 12345 displays as 12,345
            ' in a culture that uses commas.
            BusinessMileageCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "BusinessMileageCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            BusinessMileageCountTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Inputs also get DesignPermissionType.DesignByReadAccess, which their labels do not.
            BusinessMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            ' The trailing asterisk in a caption matches IsRequired = True on its control; the
            ' vehicle name label has no asterisk because that box is not required.
            BusinessMileageCountTextBox_Label = New Label With {.Caption = "Business Miles: *"}
            BusinessMileageCountTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Bounds are given as strings from 01/01/1900 to 01/01/2050. The format shows a
            ' two-digit day, an abbreviated month name and a four-digit year.
            CarServiceDateDatePicker = New DatePicker With {.Name = "CarServiceDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            CarServiceDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            CarServiceDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            CarServiceDateDatePicker_Label = New Label With {.Caption = "Car Service Date: *"}
            CarServiceDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Uses the same settings as the business mileage box, so all three mileage counts
            ' share one range and one format.
            CommutingMileageCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "CommutingMileageCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            CommutingMileageCountTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CommutingMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            CommutingMileageCountTextBox_Label = New Label With {.Caption = "Commuting Miles: *"}
            CommutingMileageCountTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            PersonalMileageCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PersonalMileageCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            PersonalMileageCountTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PersonalMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            PersonalMileageCountTextBox_Label = New Label With {.Caption = "Personal Miles: *"}
            PersonalMileageCountTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The only input without IsRequired. It is a plain text box limited to 76 characters.
            VehicleNameTextBox = New NonMaskedTextBox With {.Name = "VehicleNameTextBox", .MaxLength = 76, .Height = 23}
            VehicleNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            VehicleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            VehicleNameTextBox_Label = New Label With {.Caption = "Vehicle Name / Registration:"}
            VehicleNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, but no items are added here.
            TaxSelfEmploymentIDComboBox = New ComboBox With {.Name = "TaxSelfEmploymentIDComboBox", .IsRequired = True, .Height = 23}
            TaxSelfEmploymentIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxSelfEmploymentIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DesignByReadAccess
            TaxSelfEmploymentIDComboBox_Label = New Label With {.Caption = "Self Employment Business: *"}
            TaxSelfEmploymentIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

#Region "Implements IFields"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the other two header labels, this one is not created in the constructor, so it
        ''' stays Nothing until something assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Implements ISourceAuthoriser"

        ''' <summary>
        ''' The only property given a non-Nothing default when it is declared.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4933

#End Region

#Region "Implements ISourceTaskSecurity"

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' Both flags are nullable and start as Nothing. Each is a separate property and is set on
        ''' its own.
        ''' </summary>
        Public Property HasNoProformaData As Boolean? = Nothing
        Public Property HasProformaData As Boolean? = Nothing

#End Region

#Region "Form Specific Properties"

        ''' <summary>
        ''' Neither identifier is set in the constructor, so both stay Nothing until assigned.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxSelfEmploymentVehicleID As Integer? = Nothing

        ''' <summary>
        ''' Each control's label is stored in a property named after the control with a "_Label"
        ''' suffix.
        ''' </summary>
        Public Property BusinessMileageCountTextBox_Label As Label
        Public Property BusinessMileageCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property CarServiceDateDatePicker_Label As Label
        Public Property CarServiceDateDatePicker As DatePicker
        Public Property CommutingMileageCountTextBox_Label As Label
        Public Property CommutingMileageCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property PersonalMileageCountTextBox_Label As Label
        Public Property PersonalMileageCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property VehicleNameTextBox_Label As Label
        Public Property VehicleNameTextBox As NonMaskedTextBox
        Public Property TaxSelfEmploymentIDComboBox_Label As Label
        Public Property TaxSelfEmploymentIDComboBox As ComboBox

#End Region

    End Class
End Namespace
