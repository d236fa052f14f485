' Creates and exposes the controls of the Team Leave editor screen: three header labels, Save,
' Close and Delete buttons, and a labelled input for each leave field. The constructor builds all
' of these except the user-info header label. For each one it sets captions, heights, required
' flags and value ranges, then a security group, and for inputs also a read-only design
' permission. Each control sits in a private field behind a plain Get/Set property, so other code
' can read or replace any of them after construction. Only the three header labels are reachable
' through IFields; everything else is reached through this class itself.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security

Namespace TeamLeave.Editor

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set from the constructor argument, and because the field is ReadOnly it cannot be
        ''' reassigned anywhere else.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Form Controls"

        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The title, subtitle and user-info labels are the members that satisfy IFields. The
        ''' constructor gives only the title a caption and never creates the user-info label, so
        ''' that property stays Nothing until something assigns it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelTitleLabel = value
            End Set
        End Property
        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property
        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the controls, this nullable value comes from a property initializer and is not
        ''' touched in the constructor body.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4727

        Private _MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Save and Delete are both created with IsDataAction set and with the Team Leave security
        ''' group. Close is given a Name instead, with no data-action flag and no security group.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainSaveButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainSaveButton = value
            End Set
        End Property
        Private _MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainCancelButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainCancelButton = value
            End Set
        End Property
        Private _MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainDeleteButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainDeleteButton = value
            End Set
        End Property

        ''' <summary>
        ''' These hold record values that have no control of their own. They start as Nothing and
        ''' the constructor never assigns them.
        ''' </summary>
        Public Property ApprovedByUID As Integer? = Nothing
        Public Property TeamLeaveID As Integer? = Nothing
        Public Property LocationID As Integer? = Nothing
        Private _LeaveTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The leave type label caption ends in an asterisk because its combo is IsRequired. Every
        ''' input the constructor builds follows this pairing: the required ones carry " *" and the
        ''' two optional ones (hours and public holiday) do not.
        ''' </summary>
        Public Property LeaveTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LeaveTypeIDComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _LeaveTypeIDComboBox_Label = value
            End Set
        End Property
        Private _LeaveTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Built as required, in the Team Leave group, with a ReadOnly design permission, and with
        ''' the same setup pattern the other inputs use.
        ''' </summary>
        Public Property LeaveTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _LeaveTypeIDComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _LeaveTypeIDComboBox = value
            End Set
        End Property
        Private _LeaveYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LeaveYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LeaveYearComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _LeaveYearComboBox_Label = value
            End Set
        End Property
        Private _LeaveYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' The leave year combo is configured the same way as the leave type combo; only its Name
        ''' and label caption differ.
        ''' </summary>
        Public Property LeaveYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _LeaveYearComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _LeaveYearComboBox = value
            End Set
        End Property
        Private _NoOfHoursTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NoOfHoursTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _NoOfHoursTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _NoOfHoursTextBox_Label = value
            End Set
        End Property
        Private _NoOfHoursTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' The generic argument makes this input hold a Decimal rather than an integer, so
        ''' fractional hours such as 7.5 can be entered within the 0 to 100000000000 bounds set in
        ''' the constructor.
        ''' </summary>
        Public Property NoOfHoursTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _NoOfHoursTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                _NoOfHoursTextBox = value
            End Set
        End Property
        Private _RequestDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property RequestDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _RequestDateDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _RequestDateDatePicker_Label = value
            End Set
        End Property
        Private _RequestDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        ''' <summary>
        ''' The request, from and to date pickers share one range and one display format. They
        ''' differ only in Name and label caption.
        ''' </summary>
        Public Property RequestDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _RequestDateDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _RequestDateDatePicker = value
            End Set
        End Property
        Private _TeamMemberUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TeamMemberUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TeamMemberUIDComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _TeamMemberUIDComboBox_Label = value
            End Set
        End Property
        Private _TeamMemberUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This combo and its label are the only controls in the Leave Approval security group; all
        ''' other grouped controls use Team Leave.
        ''' </summary>
        Public Property TeamMemberUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _TeamMemberUIDComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _TeamMemberUIDComboBox = value
            End Set
        End Property
        Private _TeamHolidayIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TeamHolidayIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TeamHolidayIDComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _TeamHolidayIDComboBox_Label = value
            End Set
        End Property
        Private _TeamHolidayIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' The only combo not marked IsRequired, which is why its label reads "Public Holiday:"
        ''' with no asterisk.
        ''' </summary>
        Public Property TeamHolidayIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _TeamHolidayIDComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _TeamHolidayIDComboBox = value
            End Set
        End Property
        Private _FromDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FromDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FromDateDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _FromDateDatePicker_Label = value
            End Set
        End Property
        Private _FromDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        ''' <summary>
        ''' The from and to pickers are configured independently of each other. Each one gets only
        ''' its own fixed bounds and format.
        ''' </summary>
        Public Property FromDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _FromDateDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _FromDateDatePicker = value
            End Set
        End Property
        Private _ToDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ToDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ToDateDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ToDateDatePicker_Label = value
            End Set
        End Property
        Private _ToDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property ToDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _ToDateDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _ToDateDatePicker = value
            End Set
        End Property




#End Region

        ''' <summary>
        ''' Each input is set up in the same order: create the control, set its security group, set
        ''' its ReadOnly design permission, then create its label with the same group. Labels get a
        ''' security group but never a design permission. The header labels get neither.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Fonts come from StyleHelper at size 14 for the title and 12 for the subtitle. The
            ' subtitle has colour and font but no caption here.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Team Leave"}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' All three buttons share Height 29 and DefaultTabStop False, while every input uses
            ' Height 23.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' IsDataAction is set only on Save and Delete, which are also the only buttons given a
            ' security group.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Team Leave"
            MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Team Leave"
            LeaveTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LeaveTypeIDComboBox", .IsRequired = True, .Height = 23}
            LeaveTypeIDComboBox.ControlPermissions.SecurityGroup = "Team Leave"
            ' DesignPermissionType ReadOnly is applied to every input control, and to no label or
            ' button.
            LeaveTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            LeaveTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Leave Type: *"}
            LeaveTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Team Leave"
            LeaveYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LeaveYearComboBox", .IsRequired = True, .Height = 23}
            LeaveYearComboBox.ControlPermissions.SecurityGroup = "Team Leave"
            LeaveYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            LeaveYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Leave Year: *"}
            LeaveYearComboBox_Label.ControlPermissions.SecurityGroup = "Team Leave"
            ' MinValue 0 rules out negative hours. "G" is the general numeric format, so a value
            ' of 7.5D is shown as 7.5, without grouping separators or padded decimals. MaxLength
            ' 28 limits the number of characters that can be typed.
            NoOfHoursTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of System.Decimal)() With {.Name = "NoOfHoursTextBox", .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "G", .Height = 23}
            NoOfHoursTextBox.ControlPermissions.SecurityGroup = "Team Leave"
            NoOfHoursTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            NoOfHoursTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "No of Hours Per Day:"}
            NoOfHoursTextBox_Label.ControlPermissions.SecurityGroup = "Team Leave"
            ' Both bounds are Strings converted with CType, which parses using the current
            ' culture. Because day and month are both 01, each string gives the same date whether
            ' the culture reads day first or month first. "dd MMM yyyy" displays a two-digit day,
            ' an abbreviated month name and a four-digit year.
            RequestDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "RequestDateDatePicker", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy", .Height = 23}
            RequestDateDatePicker.ControlPermissions.SecurityGroup = "Team Leave"
            RequestDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            RequestDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Request Date: *"}
            RequestDateDatePicker_Label.ControlPermissions.SecurityGroup = "Team Leave"
            TeamMemberUIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TeamMemberUIDComboBox", .IsRequired = True, .Height = 23}
            ' Setting this combo's group to Leave Approval rather than Team Leave means its
            ' permissions are resolved against a different group from the rest of the form.
            TeamMemberUIDComboBox.ControlPermissions.SecurityGroup = "Leave Approval"
            TeamMemberUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TeamMemberUIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Team Member: *"}
            TeamMemberUIDComboBox_Label.ControlPermissions.SecurityGroup = "Leave Approval"
            ' IsRequired is left unset here, unlike every other combo, so choosing a public
            ' holiday is optional.
            TeamHolidayIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TeamHolidayIDComboBox", .Height = 23}
            TeamHolidayIDComboBox.ControlPermissions.SecurityGroup = "Team Leave"
            TeamHolidayIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TeamHolidayIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Public Holiday:"}
            TeamHolidayIDComboBox_Label.ControlPermissions.SecurityGroup = "Team Leave"
            ' The from date uses the same 1900 to 2050 bounds and format as the request date.
            ' Nothing here relates its value to the to date.
            FromDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "FromDateDatePicker", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy", .Height = 23}
            FromDateDatePicker.ControlPermissions.SecurityGroup = "Team Leave"
            FromDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FromDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "From Date: *"}
            FromDateDatePicker_Label.ControlPermissions.SecurityGroup = "Team Leave"
            ' The to date is configured exactly like the from date, which keeps the two pickers in
            ' the same range and display format.
            ToDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "ToDateDatePicker", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy", .Height = 23}
            ToDateDatePicker.ControlPermissions.SecurityGroup = "Team Leave"
            ToDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ToDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "To Date: *"}
            ToDateDatePicker_Label.ControlPermissions.SecurityGroup = "Team Leave"
        End Sub


    End Class

End Namespace
