' Builds and holds the controls of the IRS stimulus payment editor: a header title and subtitle,
' Close and Save buttons, and yes/no combo boxes with caption labels for Notice 1444 and for each
' of the first, second and third stimulus payments, each payment also having an amount box with
' its own label. The constructor creates these controls and ties Save, the inputs and their labels
' to the "TDO Submissions" security group, while Close and the header labels get no group. The
' properties expose the controls alongside nullable context values such as client, tax return and
' tax year, which start as Nothing.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms

Imports TELRAREL.Main.Screens.TaxReturn_IRSStimulusPayment.Details

Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRSStimulusPayment.Editor
''' <summary>
''' Implements IFields only through the three header label properties; every other control is a
''' plain public property reached through the concrete type.
''' </summary>
Public Class Fields

    Implements IFields

    ''' <summary>
    ''' Kept from the constructor and never reassigned, since the field is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Everything is built eagerly here, so each control property except HeaderPanelUserInfoLabel
    ''' holds a control as soon as an instance exists.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' Assigning _HeaderPanelTitleLabel writes the implicit backing field of the
        ' HeaderPanelTitleLabel auto-property, so the control is reachable through IFields without
        ' calling the setter.
        _HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "IRS Stimulus Payments"
        }
        ' The subtitle gets a smaller font and yellow text but no caption, so it stays blank until
        ' a caption is assigned.
        _HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
        }

        ' Close gets no security group and is not a data action, so unlike Save it is not tied to
        ' the TDO Submissions permissions.
        _MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
        }

        _MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
        }
        ' Only Save of the two buttons joins the security group, so permission rules for that
        ' group reach Save but not Close.
        _MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Each combo box is created with no items or data source; only its name and height are set
        ' here.
        _IRSNotice1444YNAnswerIDComboBox = New ComboBox With {
            .Name = "IRSNotice1444YNAnswerIDComboBox",
            .Height = 23
        }
        _IRSNotice1444YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Inputs get both the security group and the Field design permission type, while their
        ' labels get only the security group.
        _IRSNotice1444YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        _IRSNotice1444YNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Received IRS Notice 1444?:"}
        _IRSNotice1444YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Amounts accept decimals from 0 to 100000000000; the n2 format shows two decimals with
        ' group separators, so the maximum displays as 100,000,000,000.00, 18 characters, well
        ' inside MaxLength 28.
        _IRSStimulus2ndPaymentAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "IRSStimulus2ndPaymentAmtTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
        _IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        ' All three amount labels share the caption Amount:, so which payment an amount belongs to
        ' is told apart only by the control it is paired with, not by its caption.
        _IRSStimulus2ndPaymentAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Amount:"}
        _IRSStimulus2ndPaymentAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus2ndPaymentYNAnswerIDComboBox = New ComboBox With {
            .Name = "IRSStimulus2ndPaymentYNAnswerIDComboBox",
            .Height = 23
        }
        _IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        _IRSStimulus2ndPaymentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Received 2nd Stimulus Payment?:"}
        _IRSStimulus2ndPaymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Same limits, length and n2 format as the second payment amount box.
        _IRSStimulus3rdPaymentAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "IRSStimulus3rdPaymentAmtTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
        _IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        _IRSStimulus3rdPaymentAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Amount:"}
        _IRSStimulus3rdPaymentAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus3rdPaymentYNAnswerIDComboBox = New ComboBox With {
            .Name = "IRSStimulus3rdPaymentYNAnswerIDComboBox",
            .Height = 23
        }
        _IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        _IRSStimulus3rdPaymentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Received 3rd Stimulus Payment?:"}
        _IRSStimulus3rdPaymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Same limits, length and n2 format as the other two amount boxes.
        _IRSStimulusPaymentAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "IRSStimulusPaymentAmtTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
        _IRSStimulusPaymentAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulusPaymentAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        _IRSStimulusPaymentAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Amount:"}
        _IRSStimulusPaymentAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulusPaymentYNAnswerIDComboBox = New ComboBox With {
            .Name = "IRSStimulusPaymentYNAnswerIDComboBox",
            .Height = 23
        }
        _IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        _IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Field
        ' The first payment's controls carry no ordinal in their names, while this caption calls
        ' it the 1st payment.
        _IRSStimulusPaymentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With { .Caption = "Received 1st Stimulus Payment?:"}
        _IRSStimulusPaymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

#Region " Fields "
    ''' <summary>
    ''' AppScreenID is the only nullable property here that starts with a value; the context values
    ''' below all start as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4881

    ' ClientID Variable
    Public Property ClientID As Integer? = Nothing

    ' IsNotValidNationality Variable
    Public Property IsNotValidNationality As Boolean? = Nothing

    ' TaxReturnID Variable
    Public Property TaxReturnID As Integer? = Nothing

    ' TaxReturnStatusID_IsFinal Variable
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ' TaxYear Variable
    Public Property TaxYear As Integer? = Nothing

    ' Header Panel Title Label (above all tabs) variable definition
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    ' Header Panel Secondary Title Label (above all tabs) variable definition
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ' Header Panel User Info Label (above all tabs) variable definition
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ' IRSNotice1444YNAnswerIDComboBox_Label Variable
    Public Property IRSNotice1444YNAnswerIDComboBox_Label As Label

    ' IRSNotice1444YNAnswerIDComboBox Variable
    Public Property IRSNotice1444YNAnswerIDComboBox As ComboBox

    ' IRSStimulus2ndPaymentAmtTextBox_Label Variable
    Public Property IRSStimulus2ndPaymentAmtTextBox_Label As Label

    ' IRSStimulus2ndPaymentAmtTextBox Variable
    Public Property IRSStimulus2ndPaymentAmtTextBox As MaskedNumericTextBox(Of Decimal)

    ' IRSStimulus2ndPaymentYNAnswerIDComboBox_Label Variable
    Public Property IRSStimulus2ndPaymentYNAnswerIDComboBox_Label As Label

    ' IRSStimulus2ndPaymentYNAnswerIDComboBox Variable
    Public Property IRSStimulus2ndPaymentYNAnswerIDComboBox As ComboBox

    ' IRSStimulus3rdPaymentAmtTextBox_Label Variable
    Public Property IRSStimulus3rdPaymentAmtTextBox_Label As Label

    ' IRSStimulus3rdPaymentAmtTextBox Variable
    Public Property IRSStimulus3rdPaymentAmtTextBox As MaskedNumericTextBox(Of Decimal)

    ' IRSStimulus3rdPaymentYNAnswerIDComboBox_Label Variable
    Public Property IRSStimulus3rdPaymentYNAnswerIDComboBox_Label As Label

    ' IRSStimulus3rdPaymentYNAnswerIDComboBox Variable
    Public Property IRSStimulus3rdPaymentYNAnswerIDComboBox As ComboBox

    ' IRSStimulusPaymentAmtTextBox_Label Variable
    Public Property IRSStimulusPaymentAmtTextBox_Label As Label

    ' IRSStimulusPaymentAmtTextBox Variable
    Public Property IRSStimulusPaymentAmtTextBox As MaskedNumericTextBox(Of Decimal)

    ' IRSStimulusPaymentYNAnswerIDComboBox_Label Variable
    Public Property IRSStimulusPaymentYNAnswerIDComboBox_Label As Label

    ' IRSStimulusPaymentYNAnswerIDComboBox Variable
    Public Property IRSStimulusPaymentYNAnswerIDComboBox As ComboBox

    ' Cancel (Close) Button for Details Tab (bottom-right) variable definition
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ' Save Button for Details Tab (bottom-right) variable definition
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region
End Class
End Namespace
