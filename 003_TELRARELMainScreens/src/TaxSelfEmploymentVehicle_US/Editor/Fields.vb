' Builds every control the US self-employment vehicle editor shows: the header labels, the Close,
' Save and Delete buttons, and one input control with a caption label for each data field. All of
' them are created in the constructor, so these properties hold ready objects once construction
' finishes. The constructor puts each input control and each field label in the
' APPSCREEN_SecurityGroupName group, and marks each input control's design permission as Optional.
' Required inputs set IsRequired and end their label caption with an asterisk. The nullable
' screen-parameter properties start as Nothing, meaning no value was supplied.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Common.Helpers.RENNONOR
Namespace TaxSelfEmploymentVehicle_US.Editor
	Public Class Fields
        Implements IFields


#Region "Initialize"
        ''' <summary>
        ''' Set once in the constructor and fixed afterwards because it is ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

		''' <summary>
		''' HeaderPanelUserInfoLabel is not created here, so it stays Nothing unless a caller
		''' assigns it.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
				.ForeColor = Color.White,
				.Caption = "US Self-Employment Vehicle"
			}

			' The subtitle gets only a font and colour here; no caption is set in this
			' constructor.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
				.ForeColor = Color.Yellow
			}

            ' Close is not marked IsDataAction and gets no security group, unlike Save and Delete
            ' below. The ampersand in each caption follows the WinForms mnemonic convention, so
            ' the next letter works as the access key.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }


            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save and Delete are the only buttons given the screen security group, so only they
            ' fall under its permissions.
            MainSaveButton.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName


            ' MaxValue 2,000,000,000 is below Int32.MaxValue (2,147,483,647), so the range fits
            ' the Of Int32 type. Format "n0" shows group separators and no decimals; for example,
            ' 12345 displays as 12,345 under an en-US culture.
            BusinessMileageCountTextBox = New MaskedNumericTextBox(Of Int32) With {
                .Name = "BusinessMileageCountTextBox",
				.IsRequired = True,
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23
            }
            BusinessMileageCountTextBox.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            ' Only the input controls get a DesignPermissionType; their labels receive just the
            ' security group.
            BusinessMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            ' The trailing asterisk matches IsRequired = True on the control; VehicleNameTextBox
            ' has neither.
            BusinessMileageCountTextBox_Label = New Label With {
				.Caption = "Business Miles: *"
			}
            BusinessMileageCountTextBox_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            ' CDate reads these strings with the current culture, but "01/01/..." gives the same
            ' date whether day or month comes first. The valid range runs from the start of 1900
            ' to the start of 2050. Format "dd MMM yyyy" shows a two-digit day, an abbreviated
            ' month name and a four-digit year.
            CarServiceDateDatePicker = New DatePicker With {
                .Name = "CarServiceDateDatePicker",
				.IsRequired = True,
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .FormatString = "dd MMM yyyy",
                .Height = 23
            }
            CarServiceDateDatePicker.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            CarServiceDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            CarServiceDateDatePicker_Label = New Label With {
				.Caption = "Car Service Date: *"
			}
            CarServiceDateDatePicker_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            ' Same limits and format as BusinessMileageCountTextBox, so the three mileage inputs
            ' accept identical ranges.
            CommutingMileageCountTextBox = New MaskedNumericTextBox(Of Int32) With {
                .Name = "CommutingMileageCountTextBox",
				.IsRequired = True,
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23
            }
            CommutingMileageCountTextBox.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            CommutingMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            CommutingMileageCountTextBox_Label = New Label With {
				.Caption = "Commuting Miles: *"
			}
            CommutingMileageCountTextBox_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            ' Matches the other two mileage inputs, so all three accept 0 to 2,000,000,000 in "n0"
            ' format.
            PersonalMileageCountTextBox = New MaskedNumericTextBox(Of Int32) With {
                .Name = "PersonalMileageCountTextBox",
				.IsRequired = True,
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23
            }
            PersonalMileageCountTextBox.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            PersonalMileageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            PersonalMileageCountTextBox_Label = New Label With {
				.Caption = "Personal Miles: *"
			}
            PersonalMileageCountTextBox_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            ' This is the only input that is not required. Its plain NonMaskedTextBox accepts free
            ' text capped at 76 characters.
            VehicleNameTextBox = New NonMaskedTextBox With {
                .Name = "VehicleNameTextBox",
				.MaxLength = 76,
                .Height = 23
            }
            VehicleNameTextBox.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            VehicleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            VehicleNameTextBox_Label = New Label With {
				.Caption = "Vehicle Name / Registration:"
			}
            VehicleNameTextBox_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

            ' No items are loaded here; the constructor only creates the control and marks it
            ' required.
            TaxSelfEmploymentIDComboBox = New ComboBox With {
                .Name = "TaxSelfEmploymentIDComboBox",
				.IsRequired = True,
                .Height = 23
            }
            TaxSelfEmploymentIDComboBox.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName
            TaxSelfEmploymentIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            TaxSelfEmploymentIDComboBox_Label = New Label With {
				.Caption = "Self Employment Business: *"
			}
            TaxSelfEmploymentIDComboBox_Label.ControlPermissions.SecurityGroup = APPSCREEN_SecurityGroupName

        End Sub
#End Region

#Region "Header"
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Screen"
        ''' <summary>
        ''' This group name is shared by every input control, every field label, and the Save and
        ''' Delete buttons.
        ''' </summary>
        Public Const APPSCREEN_SecurityGroupName As String = "TDO Submissions"
        Public Const APPSCREEN_Description As String = "US Self-Employment Vehicle"
        Public Const APPSCREEN_MenuCaption As String = "US Self-Employment Vehicle"
        ''' <summary>
        ''' Unlike the constants above, this is a settable property with a default value.
        ''' </summary>
        Public Property AppScreenID As Int32? = 4954
#End Region

#Region "Screen Filter Fields"
#End Region

#Region "Screen Buttons"
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
#End Region

#Region "Screen Parameters"
        ''' <summary>
        ''' The two proforma flags are separate nullables, so a caller may set either one, both, or
        ''' neither.
        ''' </summary>
        Public Property HasNoProformaData As Boolean? = Nothing
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxReturnID As Int32? = Nothing
        Public Property TaxSelfEmploymentVehicleID As Int32? = Nothing
#End Region

#Region "Screen Fields"
        ''' <summary>
        ''' Each input property is paired with a _Label property that holds its caption and is built
        ''' next to it in the constructor.
        ''' </summary>
        Public Property BusinessMileageCountTextBox_Label As Label
        Public Property BusinessMileageCountTextBox As MaskedNumericTextBox(Of Int32)
        Public Property CarServiceDateDatePicker_Label As Label
        Public Property CarServiceDateDatePicker As DatePicker
        Public Property CommutingMileageCountTextBox_Label As Label
        Public Property CommutingMileageCountTextBox As MaskedNumericTextBox(Of Int32)
        Public Property PersonalMileageCountTextBox_Label As Label
        Public Property PersonalMileageCountTextBox As MaskedNumericTextBox(Of Int32)
        Public Property VehicleNameTextBox_Label As Label
        Public Property VehicleNameTextBox As NonMaskedTextBox
        Public Property TaxSelfEmploymentIDComboBox_Label As Label
        Public Property TaxSelfEmploymentIDComboBox As ComboBox
#End Region

    End Class
End Namespace
