' Builds and holds every control and context value for an editor screen that records when the
' taxpayer, and separately the spouse, left the US and whether and when each moved back. The
' constructor creates each control with its layout and display settings, then tags it with the
' "TDO Submissions" security group. The screen's own code is expected to read and fill these
' properties, along with the nullable context values for the client, the tax return and its
' version. Each question appears as a combo box, date picker or text box, each paired with its own
' caption label.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common

Namespace TaxReturn_DateLeftUS.Editor
    ''' <summary>
    ''' Implementing IFields lets shared screen code reach the three header labels through the
    ''' interface, without knowing this concrete class; the other properties are reached through the
    ''' class itself.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Read-only, so it is set once in the constructor and cannot be swapped for the rest of
        ''' the instance's life.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Everything is built eagerly here, so every control property below, except
        ''' HeaderPanelUserInfoLabel, is non-null as soon as the constructor returns.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            '************************************************************
            'AUTO-GENERATED CODE (Begin)
            'MANUAL EDITS WILL BE OVERWRITTEN
            '************************************************************

            Me.HeaderPanelTitleLabel = New Label With {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .Caption = "Leaving the US"
        }
            ' The subtitle gets a font and a colour but no caption here, so its text must be
            ' supplied elsewhere before it shows anything.
            Me.HeaderPanelSubTitleLabel = New Label With {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
                    .ForeColor = Color.Yellow
        }
            ' The close button sets a Name but no security group.
            Me.MainCancelButton = New Button With {
                    .Name = "CancelButton",
                    .Height = 29,
            .DefaultTabStop = False,
                    .Caption = "&Close"
        }
            ' Marked as a data action and, unlike the close button, given no Name.
            Me.MainSaveButton = New Button With {
                    .IsDataAction = True,
                    .Height = 29,
            .DefaultTabStop = False,
                    .Caption = "&Save"
        }
            ' The save button shares the same security group as the input controls, so both are
            ' governed by one permission setting.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Each input control follows the same three-step pattern: create it, assign the
            ' security group, then require that a permission exist at design time.
            Me.LivedInUSYNAnswerIDComboBox = New ComboBox With {.Name = "LivedInUSYNAnswerIDComboBox", .Height = 23}
            Me.LivedInUSYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.LivedInUSYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            ' Caption labels get the security group but keep the default design permission type,
            ' so they are governed more loosely than the inputs they describe.
            Me.LivedInUSYNAnswerIDComboBox_Label = New Label With {.Caption = "Lived in the US?:"}
            Me.LivedInUSYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseLivedInUSYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseLivedInUSYNAnswerIDComboBox", .Height = 23}
            Me.SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.SpouseLivedInUSYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Lived in the US?:"}
            Me.SpouseLivedInUSYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The bounds are parsed from strings, but day and month are both 01, so 01/01/1900
            ' reads as 1 January 1900 under either day-first or month-first order. Values display
            ' like "05 Mar 2021". All four date pickers share these bounds and this format.
            Me.SpouseUSDepartureDateDatePicker = New DatePicker With {.Name = "SpouseUSDepartureDateDatePicker", .Height = 23, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy"}
            Me.SpouseUSDepartureDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseUSDepartureDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.SpouseUSDepartureDateDatePicker_Label = New Label With {.Caption = "Date Spouse Left US:"}
            Me.SpouseUSDepartureDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseUSReturnDateDatePicker = New DatePicker With {.Name = "SpouseUSReturnDateDatePicker", .Height = 23, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy"}
            Me.SpouseUSReturnDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseUSReturnDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.SpouseUSReturnDateDatePicker_Label = New Label With {.Caption = "Date Spouse Moved Back to US:"}
            Me.SpouseUSReturnDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseUSReturnYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseUSReturnYNAnswerIDComboBox", .Height = 23}
            Me.SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.SpouseUSReturnYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Moved Back to US?:"}
            Me.SpouseUSReturnYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USDepartureDateDatePicker = New DatePicker With {.Name = "USDepartureDateDatePicker", .Height = 23, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy"}
            Me.USDepartureDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USDepartureDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.USDepartureDateDatePicker_Label = New Label With {.Caption = "Date Left US:"}
            Me.USDepartureDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The notes box is the only free-text input; it accepts several lines, capped at 255
            ' characters in total.
            Me.USDepartureTextTextBox = New NonMaskedTextBox With {.Name = "USDepartureTextTextBox", .Height = 23, .MaxLength = 255, .IsMultiLine = True}
            Me.USDepartureTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USDepartureTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.USDepartureTextTextBox_Label = New Label With {.Caption = "Date Left US Notes:"}
            Me.USDepartureTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USReturnDateDatePicker = New DatePicker With {.Name = "USReturnDateDatePicker", .Height = 23, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .FormatString = "dd MMM yyyy"}
            Me.USReturnDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USReturnDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.USReturnDateDatePicker_Label = New Label With {.Caption = "Date Moved Back to US:"}
            Me.USReturnDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USReturnYNAnswerIDComboBox = New ComboBox With {.Name = "USReturnYNAnswerIDComboBox", .Height = 23}
            Me.USReturnYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.USReturnYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.PermissionMustExist
            Me.USReturnYNAnswerIDComboBox_Label = New Label With {.Caption = "Moved Back to US?:"}
            Me.USReturnYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            '************************************************************
            'AUTO-GENERATED CODE (End)
            'MANUAL EDITS WILL BE OVERWRITTEN
            '************************************************************

        End Sub

        '************************************************************
        'AUTO-GENERATED CODE (Begin)
        'MANUAL EDITS WILL BE OVERWRITTEN
        '************************************************************

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Created in the constructor and exposed through IFields for the shared header.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Not assigned in the constructor, so it stays Nothing until something outside this class
        ''' sets it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' A fixed screen identifier, set as the property's initial value rather than in the
        ''' constructor.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4868
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' Context values start as Nothing, meaning not yet known; because they are nullable, an
        ''' unset value can be told apart from zero or False.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' Flags whose names end in _IsNo or _IsFinal are stored as nullable booleans, so three
        ''' states are possible: True, False and not yet set.
        ''' </summary>
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property IsProformaLivedInUS As Boolean? = Nothing
        Public Property IsProformaSpouseLivedInUS As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        ''' <summary>
        ''' Stored alongside TaxReturnID, so the screen can tell which version of the return its
        ''' values came from.
        ''' </summary>
        Public Property VersionNo As Integer? = Nothing

        ''' <summary>
        ''' Each label and its input control are declared in adjacent pairs, in alphabetical order
        ''' of the control name rather than screen order, and each pair shares one naming prefix.
        ''' </summary>
        Public Property LivedInUSYNAnswerIDComboBox_Label As Label
        Public Property LivedInUSYNAnswerIDComboBox As ComboBox
        Public Property SpouseLivedInUSYNAnswerIDComboBox_Label As Label
        Public Property SpouseLivedInUSYNAnswerIDComboBox As ComboBox
        Public Property SpouseUSDepartureDateDatePicker_Label As Label
        Public Property SpouseUSDepartureDateDatePicker As DatePicker
        Public Property SpouseUSReturnDateDatePicker_Label As Label
        Public Property SpouseUSReturnDateDatePicker As DatePicker
        Public Property SpouseUSReturnYNAnswerIDComboBox_Label As Label
        Public Property SpouseUSReturnYNAnswerIDComboBox As ComboBox
        Public Property USDepartureDateDatePicker_Label As Label
        Public Property USDepartureDateDatePicker As DatePicker
        Public Property USDepartureTextTextBox_Label As Label
        Public Property USDepartureTextTextBox As NonMaskedTextBox
        Public Property USReturnDateDatePicker_Label As Label
        Public Property USReturnDateDatePicker As DatePicker
        Public Property USReturnYNAnswerIDComboBox_Label As Label
        Public Property USReturnYNAnswerIDComboBox As ComboBox

        '************************************************************
        'AUTO-GENERATED CODE (End)
        'MANUAL EDITS WILL BE OVERWRITTEN
        '************************************************************

    End Class
End Namespace
