' Builds and holds the controls for a timesheet editing screen. These are the header labels, the
' Close, Save and Delete buttons, and a labelled input for each of client, region, team member,
' date, hours, internal task type, timesheet type and project. The constructor creates every
' control with its caption, height, limits and required flag, and gives most of them the
' "Timesheets" security group. The properties then expose the controls so that other code can
' place them and read their values. Alongside the controls the class keeps nullable record state
' that starts as Nothing, plus a fixed screen id.
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Letters
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Panels.Base
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ListViews
Imports RalnoRo.WinForms.Controls.TabControls
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.FileSelectors
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Controls.Logos
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Interfaces

Namespace Timesheet.Editor

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned once in the constructor and never reassigned, because the field is ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The header title has a fixed caption. The subtitle gets only a font and a colour
            ' here, so its caption stays unset until something assigns it.
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Timesheet"
            }

            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Close is the only one of the three main buttons that gets no "Timesheets" security
            ' group, so permission rules for that group are not attached to it.
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save and Delete share the same setup: IsDataAction, height 29 and DefaultTabStop
            ' False. Each then gets the group on the following statement.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "Timesheets"

            MainDeleteButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainDeleteButton.ControlPermissions.SecurityGroup = "Timesheets"

            ' The ">>" button goes with the client text box and its label, and all three share the
            ' same security group.
            ClientIDSelector_Button = New Button() With {
                .Caption = ">>",
                .IsDataAction = True
            }

            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Timesheets"

            ClientIDSelector = New NonMaskedTextBox() With {
                .Name = "ClientIDSelector"
            }

            ClientIDSelector.ControlPermissions.SecurityGroup = "Timesheets"
            ' The client text box is the only input given the Hidden design permission type. Every
            ' other input gets Editable.
            ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ClientIDSelector_Label = New Label() With {
                .Caption = "Client:"
            }

            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Timesheets"

            CostCentreIDComboBox = New ComboBox() With {
                .Name = "CostCentreIDComboBox",
                .Height = 23
            }

            CostCentreIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            CostCentreIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            CostCentreIDComboBox_Label = New Label() With {
                .Caption = "Region:"
            }

            CostCentreIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' The four required inputs are team member, date, hours and timesheet type. Each has
            ' IsRequired True and a label caption ending in "*". Client, region, internal task
            ' type and project have neither.
            TeamMemberUIDComboBox = New ComboBox() With {
                .Name = "TeamMemberUIDComboBox",
                .IsRequired = True,
                .Height = 23
            }

            TeamMemberUIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            TeamMemberUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            TeamMemberUIDComboBox_Label = New Label() With {
                .Caption = "Team Member: *"
            }

            TeamMemberUIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' The minimum and maximum dates are given as strings, so the DatePicker decides how
            ' they are read. "dd MMM yyyy" shows a two-digit day, an abbreviated month name and a
            ' four-digit year.
            TimesheetDateDatePicker = New DatePicker() With {
                .Name = "TimesheetDateDatePicker",
                .IsRequired = True,
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .FormatString = "dd MMM yyyy",
                .Height = 23
            }

            TimesheetDateDatePicker.ControlPermissions.SecurityGroup = "Timesheets"
            TimesheetDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Editable

            TimesheetDateDatePicker_Label = New Label() With {
                .Caption = "Timesheet Date: *"
            }

            TimesheetDateDatePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' Hours are typed as Decimal, which matches the D-suffixed limits 0 and 100000000000.
            ' "F2" is the .NET fixed-point format with two decimals, so 7.5 displays as 7.50.
            ' MaxLength caps the typed text at 28 characters.
            TimesheetHoursTextBox = New MaskedNumericTextBox(Of Decimal)() With {
                .Name = "TimesheetHoursTextBox",
                .IsRequired = True,
                .MinValue = 0D,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "F2",
                .Height = 23
            }

            TimesheetHoursTextBox.ControlPermissions.SecurityGroup = "Timesheets"
            TimesheetHoursTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            TimesheetHoursTextBox_Label = New Label() With {
                .Caption = "Timesheet Hours: *"
            }

            TimesheetHoursTextBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' Internal task type and timesheet type are separate combo boxes, and nothing in this
            ' class links their contents. Only the timesheet type is required.
            TimesheetSubTypeIDComboBox = New ComboBox() With {
                .Name = "TimesheetSubTypeIDComboBox",
                .Height = 23
            }

            TimesheetSubTypeIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            TimesheetSubTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            TimesheetSubTypeIDComboBox_Label = New Label() With {
                .Caption = "Internal Task Type:"
            }

            TimesheetSubTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            TimesheetTypeIDComboBox = New ComboBox() With {
                .Name = "TimesheetTypeIDComboBox",
                .IsRequired = True,
                .Height = 23
            }

            TimesheetTypeIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            TimesheetTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            TimesheetTypeIDComboBox_Label = New Label() With {
                .Caption = "Timesheet Type: *"
            }

            TimesheetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ProjectIDComboBox = New ComboBox() With {
                .Name = "ProjectIDComboBox",
                .Height = 23
            }

            ProjectIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            ProjectIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

            ProjectIDComboBox_Label = New Label() With {
                .Caption = "Project:"
            }

            ProjectIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"
        End Sub

        ''' <summary>
        ''' The three header labels are the only members bound to IFields through Implements
        ''' clauses. HeaderPanelUserInfoLabel is not created by the constructor, so it stays Nothing
        ''' until it is assigned.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' AppScreenID is the only nullable member that starts with a value rather than Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4704
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' TimesheetID, IsInternal and IsProject start as Nothing, so any reader must handle the
        ''' unset case and not assume False or zero.
        ''' </summary>
        Public Property TimesheetID As Integer? = Nothing
        Public Property IsInternal As Boolean? = Nothing
        Public Property IsProject As Boolean? = Nothing

        Public Property ClientIDSelector_Label As Label
        Public Property ClientIDSelector As NonMaskedTextBox
        Public Property ClientIDSelector_Button As Button

        ''' <summary>
        ''' ClientID is stored apart from the ClientIDSelector text box, and this class does not
        ''' keep the two in step. Setting one leaves the other unchanged.
        ''' </summary>
        Public Property ClientID As Integer?

        Public Property CostCentreIDComboBox_Label As Label
        Public Property CostCentreIDComboBox As ComboBox

        Public Property TeamMemberUIDComboBox_Label As Label
        Public Property TeamMemberUIDComboBox As ComboBox

        Public Property TimesheetDateDatePicker_Label As Label
        ''' <summary>
        ''' The type is written with its full namespace, although the DateTimePickers import would
        ''' also resolve DatePicker.
        ''' </summary>
        Public Property TimesheetDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property TimesheetHoursTextBox_Label As Label
        Public Property TimesheetHoursTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property TimesheetSubTypeIDComboBox_Label As Label
        Public Property TimesheetSubTypeIDComboBox As ComboBox

        Public Property TimesheetTypeIDComboBox_Label As Label
        Public Property TimesheetTypeIDComboBox As ComboBox

        Public Property ProjectIDComboBox_Label As Label
        ''' <summary>
        ''' Each input is paired with a label property ending in "_Label". All the pairs except the
        ''' project pair are created just before it.
        ''' </summary>
        Public Property ProjectIDComboBox As ComboBox
    End Class
End Namespace
