' Creates every header label, main button and input control of the alimony-received editor in one
' constructor and sets each control's caption, size, validation range and display format. Every
' control except the Cancel button and the header labels is put in the same security group. Each
' required input is paired with a label whose caption ends in "*", and the optional prior-year box
' has no asterisk. The record IDs and flags start as Nothing, and only AppScreenID has a default.
Namespace TaxAlimony_Received.Editor
    ''' <summary>
    ''' Holds the controls and record state for one alimony-received editor. IFields exposes the
    ''' header labels, main buttons and IDs through one RalnoRo interface.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This is the only ID with a default value, so the screen ID is known as soon as the
        ''' object exists.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4945
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' These are nullable so that a value nobody has set stays Nothing rather than reading as 0
        ''' or False.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxAlimonyID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing

        Public Property AgreementDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AgreementDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property AlimonyAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AlimonyAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property PriorYearAlimonyAmtUSDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PriorYearAlimonyAmtUSDTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Alimony Received"
            }
            ' Unlike the title, the subtitle gets no caption here, only its 12-point font and
            ' yellow colour.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = System.Drawing.Color.Yellow
            }

            ' The Close button is not flagged IsDataAction and gets no security group, while Save
            ' and Delete get both.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save and Delete share the data-action flag and the security group, and none of the
            ' three buttons is a default tab stop.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Both bounds are parsed from strings in which the day and the month are both 01, so
            ' each gives 1 January in either day-first or month-first culture. The display shows a
            ' two-digit day, the short month name and a four-digit year.
            AgreementDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                .Name = "AgreementDateDatePicker",
                .IsRequired = True,
                .MinValue = CType("01/01/1900", Date),
                .MaxValue = CType("01/01/2050", Date),
                .FormatString = "dd MMM yyyy",
                .Height = 23
            }
            AgreementDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The editable inputs get Modify design permission, while the prior-year box gets View
            ' instead.
            AgreementDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
            AgreementDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Agreement Date: *"
            }
            AgreementDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The amount must lie between 0 and 100,000,000,000 and uses "n2", so two decimals and
            ' group separators are shown. In an en-US culture the maximum displays as
            ' "100,000,000,000.00", which is 18 characters and well inside MaxLength 28.
            AlimonyAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "AlimonyAmtTextBox",
                .IsRequired = True,
                .MinValue = 0D,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n2",
                .Height = 23
            }
            AlimonyAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            AlimonyAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
            AlimonyAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Alimony Amount: *"
            }
            AlimonyAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' No items are added to the combo here. It is only marked as required.
            CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "CurrencyIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
            CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Currency: *"
            }
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This box has no IsRequired, MinValue or MaxValue, so an empty or any numeric value
            ' passes its own checks. Only the "n2" display format applies.
            PriorYearAlimonyAmtUSDTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "PriorYearAlimonyAmtUSDTextBox",
                .FormatString = "n2",
                .Height = 23
            }
            PriorYearAlimonyAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PriorYearAlimonyAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            PriorYearAlimonyAmtUSDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Alimony Received Prior Year Value (USD):"
            }
            PriorYearAlimonyAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The caption shown to the user for this combo is "Recipient".
            TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "TSJTypeIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
            TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Recipient: *"
            }
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub
    End Class
End Namespace
