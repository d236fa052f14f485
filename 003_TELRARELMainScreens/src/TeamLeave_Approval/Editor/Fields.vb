' Builds and holds the controls for a team leave approval editor: header labels, Save and Close
' buttons, and a labelled box for each leave figure shown for one team member's request. The
' constructor creates every control up front and assigns it to a public property, so whatever lays
' out the screen reads ready-made instances rather than building its own. Each edit control and
' each label is put in the same "Leave Approval" security group. Each edit control is also marked
' read-only at design level, so the Save button is the one control here that acts on data. Three
' nullable values beside the controls carry data about the request, not UI.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.GridViews
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.TreeViews
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common

Namespace TeamLeave_Approval.Editor
''' <summary>
''' Only the three header label properties are tied to IFields; every other member is public on the
''' class alone, so code that needs the edit fields or buttons must hold a Fields reference rather
''' than an IFields.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once in the constructor from its argument and read-only afterwards, so the instance
    ''' keeps the configuration it was built with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    #Region "Main Screen Controls"

        Public Property HeaderPanelTitleLabel As Label  Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements  IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts with a fixed value instead of Nothing, so it already has a value before the
        ''' constructor body runs; the nullable properties below start empty.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4741
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

    #End Region

        ''' <summary>
        ''' Plain values rather than controls; each starts as Nothing, so code reading them must
        ''' handle the unset case until something assigns them.
        ''' </summary>
        Public Property TeamLeaveID As Integer? = Nothing
        Public Property TeamMemberUserDisplayName As String = Nothing
        Public Property TrafficLightID As Integer? = Nothing


    #Region "Edit Fields"

        ''' <summary>
        ''' Each edit field comes as a pair, a caption label and the control it describes, named
        ''' with a _Label suffix; the constructor builds both halves of every pair.
        ''' </summary>
        Public Property ApprovedLeaveDaysTextBox_Label As Label
        ''' <summary>
        ''' Whole-number figures use MaskedNumericTextBox(Of Integer), while the leave type name,
        ''' request text and warnings use NonMaskedTextBox, so the value type of each field follows
        ''' from its declared control type.
        ''' </summary>
        Public Property ApprovedLeaveDaysTextBox As MaskedNumericTextBox(Of Integer)
        Public Property ApprovedLeaveToDateDaysTextBox_Label As Label
        Public Property ApprovedLeaveToDateDaysTextBox As MaskedNumericTextBox(Of Integer)
        Public Property ApprovedSickDaysTextBox_Label As Label
        Public Property ApprovedSickDaysTextBox As MaskedNumericTextBox(Of Integer)
        Public Property LeaveAllowanceTextBox_Label As Label
        Public Property LeaveAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property LeaveTypeNameTextBox_Label As Label
        Public Property LeaveTypeNameTextBox As NonMaskedTextBox
        Public Property LeaveYearTextBox_Label As Label
        Public Property LeaveYearTextBox As MaskedNumericTextBox(Of Integer)
        Public Property RemainingLeaveAllowanceTextBox_Label As Label
        Public Property RemainingLeaveAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property RemainingLeaveToDateAllowanceTextBox_Label As Label
        Public Property RemainingLeaveToDateAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property RemainingSickLeaveAllowanceTextBox_Label As Label
        Public Property RemainingSickLeaveAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property SickLeaveAllowanceTextBox_Label As Label
        Public Property SickLeaveAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property TeamHolidayAllowanceTextBox_Label As Label
        Public Property TeamHolidayAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property TeamLeaveTextTextBox_Label As Label
        Public Property TeamLeaveTextTextBox As NonMaskedTextBox
        Public Property TotalLeaveAllowanceTextBox_Label As Label
        Public Property TotalLeaveAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property TotalLeaveToDateAllowanceTextBox_Label As Label
        Public Property TotalLeaveToDateAllowanceTextBox As MaskedNumericTextBox(Of Integer)
        Public Property WarningTextTextBox_Label As Label
        Public Property WarningTextTextBox As NonMaskedTextBox
        Public Property WorkingDayCountTextBox_Label As Label
        Public Property WorkingDayCountTextBox As MaskedNumericTextBox(Of Integer)

    #End Region

    ''' <summary>
    ''' Builds every control once, region by region; no control refers to another, so the order
    ''' within each region only keeps each box next to its permissions and label.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration


        #Region "Main Screen Controls"

            ' The title caption is fixed here, while the subtitle below gets only font and colour,
            ' so its text is left for other code to set.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Team Leave Approval"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The control Name is "CancelButton" while the property is MainCancelButton, so a
            ' lookup by control name must use the former; the caption reads Close rather than
            ' Cancel. DefaultTabStop is False on both buttons, whereas the text boxes leave it
            ' unset.
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
                }

            ' IsDataAction is set on Save only, which sets it apart from Close; unlike Close it is
            ' given no Name.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
                }

                ' Puts Save in the same group as every field and label, so that group's
                ' permissions cover both the data shown and the button that acts on it.
                MainSaveButton.ControlPermissions.SecurityGroup = "Leave Approval"

        #End Region


        #Region "Edit Fields"

            ' The allowance boxes use n0, whole numbers with group separators, so 1500 shows as
            ' 1,500 under a culture that groups with commas; right alignment keeps the digits
            ' lined up down the column.
            ApprovedLeaveDaysTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "ApprovedLeaveDaysTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            ' Each edit control gets both SecurityGroup and DesignPermissionType ReadOnly, while
            ' its label gets the group only; a field meant to become editable needs its
            ' DesignPermissionType changed here.
            ApprovedLeaveDaysTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            ApprovedLeaveDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Labels are given no Name, so they are reached through their properties rather than
            ' by control name.
            ApprovedLeaveDaysTextBox_Label = New Label With {
                .Caption = "Approved Leave Days:"
                }
            ApprovedLeaveDaysTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ' The To Date boxes are formatted exactly like their full-period counterparts, so only
            ' the caption tells the two apart on screen.
            ApprovedLeaveToDateDaysTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "ApprovedLeaveToDateDaysTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            ApprovedLeaveToDateDaysTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            ApprovedLeaveToDateDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ApprovedLeaveToDateDaysTextBox_Label = New Label With {
                .Caption = "Approved Leave Days (To Date):"
                }
            ApprovedLeaveToDateDaysTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ApprovedSickDaysTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "ApprovedSickDaysTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            ApprovedSickDaysTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            ApprovedSickDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ApprovedSickDaysTextBox_Label = New Label With {
                .Caption = "Approved Sick Days:"
                }
            ApprovedSickDaysTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            LeaveAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "LeaveAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            LeaveAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            LeaveAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption says Vacation Allowance while the property says LeaveAllowance, so
            ' searching for the on-screen text will not lead to the property name.
            LeaveAllowanceTextBox_Label = New Label With {
                .Caption = "Vacation Allowance:"
                }
            LeaveAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ' No FormatString or alignment is set, since the box holds a name rather than a
            ' number.
            LeaveTypeNameTextBox = New NonMaskedTextBox With {
                .Name = "LeaveTypeNameTextBox",
                .Height = 23
            }
            LeaveTypeNameTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            LeaveTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            LeaveTypeNameTextBox_Label = New Label With {
                .Caption = "Leave Type:"
                }
            LeaveTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ' Uses d0 instead of n0 so a year prints without a group separator: 2024 shows as
            ' 2024, where n0 would give 2,024 under a comma-grouping culture. No TextAlignment is
            ' set, so it keeps the control's default rather than the right alignment of the
            ' allowance boxes.
            LeaveYearTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "LeaveYearTextBox",
                .FormatString = "d0",
                .Height = 23
            }
            LeaveYearTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            LeaveYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            LeaveYearTextBox_Label = New Label With {
                .Caption = "Leave Year:"
                }
            LeaveYearTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            RemainingLeaveAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "RemainingLeaveAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            RemainingLeaveAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            RemainingLeaveAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            RemainingLeaveAllowanceTextBox_Label = New Label With {
                .Caption = "Remaining Leave Allowance:"
                }
            RemainingLeaveAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            RemainingLeaveToDateAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "RemainingLeaveToDateAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            RemainingLeaveToDateAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            RemainingLeaveToDateAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            RemainingLeaveToDateAllowanceTextBox_Label = New Label With {
                .Caption = "Remaining Leave Allowance (To Date):"
                }
            RemainingLeaveToDateAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            RemainingSickLeaveAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "RemainingSickLeaveAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            RemainingSickLeaveAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            RemainingSickLeaveAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            RemainingSickLeaveAllowanceTextBox_Label = New Label With {
                .Caption = "Remaining Sick Leave Allowance:"
                }
            RemainingSickLeaveAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            SickLeaveAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "SickLeaveAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            SickLeaveAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            SickLeaveAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            SickLeaveAllowanceTextBox_Label = New Label With {
                .Caption = "Sick Leave Allowance:"
                }
            SickLeaveAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            TeamHolidayAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "TeamHolidayAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            TeamHolidayAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            TeamHolidayAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption says Public Holiday Allowance while the property says TeamHoliday,
            ' another place where screen text and property name differ.
            TeamHolidayAllowanceTextBox_Label = New Label With {
                .Caption = "Public Holiday Allowance:"
                }
            TeamHolidayAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            TeamLeaveTextTextBox = New NonMaskedTextBox With {
                .Name = "TeamLeaveTextTextBox",
                .Height = 23
            }
            TeamLeaveTextTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            TeamLeaveTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption says Leave Request for the box named TeamLeaveText, so the request text
            ' appears under that caption.
            TeamLeaveTextTextBox_Label = New Label With {
                .Caption = "Leave Request:"
            }
            TeamLeaveTextTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            TotalLeaveAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "TotalLeaveAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            TotalLeaveAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            TotalLeaveAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            TotalLeaveAllowanceTextBox_Label = New Label With {
                .Caption = "Total Leave Allowance:"
                }
            TotalLeaveAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            TotalLeaveToDateAllowanceTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "TotalLeaveToDateAllowanceTextBox",
                .FormatString = "n0",
                .TextAlignment = HorizontalAlignment.Right,
                .Height = 23
            }
            TotalLeaveToDateAllowanceTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            TotalLeaveToDateAllowanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            TotalLeaveToDateAllowanceTextBox_Label = New Label With {
                .Caption = "Total Leave Allowance (To Date):"
                }
            TotalLeaveToDateAllowanceTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ' IsMultiLine lets the warning text run over several lines, though the Height of 23
            ' set here is the same as the single-line boxes.
            WarningTextTextBox = New NonMaskedTextBox With {
                .Name = "WarningTextTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            WarningTextTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            WarningTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            WarningTextTextBox_Label = New Label With {
                .Caption = "Warnings:"
                }
            WarningTextTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

            ' Uses n0 like the allowance boxes but, like the year box, sets no TextAlignment, so
            ' working days keep the control's default alignment.
            WorkingDayCountTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "WorkingDayCountTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            WorkingDayCountTextBox.ControlPermissions.SecurityGroup = "Leave Approval"
            WorkingDayCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            WorkingDayCountTextBox_Label = New Label With {
                .Caption = "Working Days:"
                }
            ' Last pair built. A new field needs a property pair declared above and the same
            ' create, group and read-only steps repeated here; a control that skips the group step
            ' will not carry the Leave Approval group.
            WorkingDayCountTextBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"

        #End Region

    End Sub

End Class
End Namespace
