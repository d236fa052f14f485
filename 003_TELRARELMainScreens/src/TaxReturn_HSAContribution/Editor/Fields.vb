Namespace TaxReturn_HSAContribution.Editor
    ''' <summary>
    ''' Holds every control of the HSA contribution editor, all built in the constructor. The
    ''' IFields members are how the framework reaches the header labels, the save and cancel
    ''' buttons, and the screen ID.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor; no other member shown here reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never assigns this label, so it stays Nothing until other code sets it,
        ''' unlike the title and subtitle labels.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This is the only nullable property here that starts with a value; the other three start
        ''' as Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4921

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Being a nullable Boolean, Nothing here means the answer is not yet known, which code
        ''' reading it must keep apart from False.
        ''' </summary>
        Public Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' Starts as Nothing; the constructor never sets it, so other code must fill it before it
        ''' names a tax return.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing

        ''' <summary>
        ''' Like the nationality flag, this is three-state: Nothing, True or False.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property HSAContributionAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Typed as Decimal, so the entered amount keeps exact cents rather than binary rounding.
        ''' </summary>
        Public Property HSAContributionAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property HSAContributionYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HSAContributionYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property HSACoverageTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HSACoverageTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Builds the controls in a fixed order: header labels, then Close and Save, then one input
        ''' and its label for each of amount, contribution answer and coverage type.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            Me._cfg = configuration

            ' The title is the only label given a fixed caption up front; it is white at font size
            ' 14.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Health Savings Account Contributions"
            }
            ' No caption is set, so the yellow subtitle stays blank until other code fills it.
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The ampersand in each caption sets the Alt access key: Alt+C closes and Alt+S saves.
            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Only Save is flagged as a data action; Close is not.
            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            With Me.MainSaveButton
                ' Save, every input and every label all use the same "TDO Submissions" group.
                ' Changing it in one place only would leave the screen split across two permission
                ' sets.
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With
            'Amount
            Me.HSAContributionAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "HSAContributionAmtTextBox",
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n2",
                .Height = 23
            }
            ' The text box accepts 0 to 100,000,000,000. Under a culture with comma grouping, "n2"
            ' shows the top value as 100,000,000,000.00, which is 18 characters and well within
            ' MaxLength 28.
            With Me.HSAContributionAmtTextBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                ' Only the input controls get the Visible design permission type. Their labels
                ' carry just the security group.
                .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            End With
            ' The label has no Name, unlike its text box, so code that looks controls up by name
            ' finds only the input.
            Me.HSAContributionAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Amount in USD:"
            }

            With Me.HSAContributionAmtTextBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With
            'Is Contribute through HSA Plan
            Me.HSAContributionYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "HSAContributionYNAnswerIDComboBox",
                .Height = 23
            }
            ' This constructor adds no items or data source, so the yes/no list starts empty.
            With Me.HSAContributionYNAnswerIDComboBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            End With
            ' This is the caption shown beside the contribution yes/no box.
            Me.HSAContributionYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Contributed to HSA?:"
            }
            With Me.HSAContributionYNAnswerIDComboBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With
            'Coverage Type
            Me.HSACoverageTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "HSACoverageTypeIDComboBox",
                .Height = 23
            }
            ' This repeats the permission setup of the other two inputs, so all three inputs are
            ' shown or hidden by the same group rule.
            With Me.HSACoverageTypeIDComboBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            End With
            ' As with the other combo box, this constructor fills no coverage choices.
            Me.HSACoverageTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Coverage Under HDHP?:"
            }
            ' This last label completes the pattern: every label carries the group but no design
            ' permission type.
            With Me.HSACoverageTypeIDComboBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With
        End Sub


    End Class
End Namespace
