' Builds the controls for an editor screen that records a gift to a person, all created in the
' constructor. The screen gets header labels, Close, Save and Delete buttons, and a caption label
' paired with an input control for each field. Each input is given a name, size and format limits,
' and permission settings under one security group, and the captions of required inputs end with
' an asterisk. Record-state values such as IDs, flags and a version number are nullable properties
' that start as Nothing and are set only by code outside this class.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Containers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.SplitControls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckedListBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.TreeViews
Imports RalnoRo.WinForms.Controls.Documents
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers

Namespace TaxGift_ToPerson.Editor

    ''' <summary>
    ''' Only the three header label properties are bound to IFields; the buttons, state values and
    ''' field controls are plain public properties of this class.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor; nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title caption is fixed text, shown white at 14 point.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                            .Font = StyleHelper.GetFont(14, False, False),
                            .ForeColor = Color.White,
                            .Caption = "Gift Made"
                        }

            ' No caption is assigned to the subtitle here, unlike the title, and it is shown in
            ' yellow at 12 point.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                            .Font = StyleHelper.GetFont(12, False, False),
                            .ForeColor = Color.Yellow
                        }

            ' The ampersand in each caption marks the next letter as the keyboard mnemonic, so
            ' Alt+C triggers Close. Unlike Save and Delete, Close is not flagged as a data action
            ' and gets no security group.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save and Delete are flagged IsDataAction and placed under the same security group,
            ' so they fall under the same permission settings as the input fields.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Each field follows the same four-step pattern: create the control with a Name
            ' matching its property, set its group, set its design permission type, and then
            ' create its caption label under the same group.
            CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The amount is a Decimal limited to the range 0 to 100000000000, and the input text
            ' is limited to 28 characters by a Short literal. The "n2" format shows two decimals
            ' with group separators, so 1234.5 is shown as 1,234.50 under a culture that uses
            ' commas for grouping.
            GiftAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "GiftAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28S, .FormatString = "n2", .Height = 23}
            GiftAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            GiftAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gift Amt: *"}
            GiftAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The minimum and maximum are given as strings, and the format string shows the day as
            ' two digits, the month as an abbreviated name and the year as four digits.
            GiftDateDatePicker = New DatePicker With {.Name = "GiftDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            GiftDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            GiftDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gift Date: *"}
            GiftDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The description is multi-line but is limited to 255 characters, like every text
            ' field on this screen.
            GiftDescTextBox = New NonMaskedTextBox With {.Name = "GiftDescTextBox", .IsRequired = True, .MaxLength = 255, .IsMultiLine = True, .Height = 23}
            GiftDescTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            GiftDescTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gift Description: *"}
            GiftDescTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The reason is not marked IsRequired, and its caption has no asterisk, though its
            ' design permission type is set to Required like the other inputs.
            GiftReasonTextTextBox = New NonMaskedTextBox With {.Name = "GiftReasonTextTextBox", .MaxLength = 255, .IsMultiLine = True, .Height = 23}
            GiftReasonTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftReasonTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            GiftReasonTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Reason for Gift:"}
            GiftReasonTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The caption for this required single-line field reads "To Name".
            GiftToFromTextTextBox = New NonMaskedTextBox With {.Name = "GiftToFromTextTextBox", .IsRequired = True, .MaxLength = 255, .Height = 23}
            GiftToFromTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GiftToFromTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            GiftToFromTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "To Name: *"}
            GiftToFromTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Other Relationship is an optional single-line field, so it has no IsRequired flag
            ' and no asterisk in its caption.
            OtherRelationshipTextTextBox = New NonMaskedTextBox With {.Name = "OtherRelationshipTextTextBox", .MaxLength = 255, .Height = 23}
            OtherRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherRelationshipTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            OtherRelationshipTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Relationship:"}
            OtherRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' No items are loaded into this combo box here; it is only created and marked
            ' required.
            TaxRelationshipIDComboBox = New ComboBox With {.Name = "TaxRelationshipIDComboBox", .IsRequired = True, .Height = 23}
            TaxRelationshipIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxRelationshipIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            TaxRelationshipIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Relationship Type: *"}
            TaxRelationshipIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gift Relates To: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing until some other code
        ''' assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This is the only property here that starts with a value; being nullable, it can still be
        ''' set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4161

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        ''' <summary>
        ''' None of these state values is assigned in this class, so each stays Nothing until code
        ''' outside sets it. Each Boolean? can be True, False or Nothing, so a check for True must
        ''' also handle Nothing.
        ''' </summary>
        Public Property GiftFullName As String = Nothing
        Public Property TaxGiftID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxRelationshipID_IsOther As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing

#Region "Dynamic Form Components"
        ''' <summary>
        ''' Each input property below has a matching _Label property, and the input's Name set in
        ''' the constructor is the same as its property name. The labels get no Name.
        ''' </summary>
        Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrencyIDComboBox As ComboBox

        Public Property GiftAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GiftAmtTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property GiftDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GiftDateDatePicker As DatePicker

        Public Property GiftDescTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GiftDescTextBox As NonMaskedTextBox

        Public Property GiftReasonTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GiftReasonTextTextBox As NonMaskedTextBox

        Public Property GiftToFromTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GiftToFromTextTextBox As NonMaskedTextBox

        Public Property OtherRelationshipTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OtherRelationshipTextTextBox As NonMaskedTextBox

        Public Property TaxRelationshipIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TaxRelationshipIDComboBox As ComboBox

        Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TSJTypeIDComboBox As ComboBox

#End Region

    End Class

End Namespace
