' Builds the controls and context values for the tax home history editor screen. The constructor
' creates the header labels, the Close, Save and Delete buttons, and four input controls, each
' paired with a caption label. Public properties expose these controls and the record identifiers
' to the code that lays out the screen. Save, Delete, every input and every input label share the
' "TDO Submissions" security group, so that group's permission governs editing. Close has no
' group. HeaderPanelUserInfoLabel is not created here and stays Nothing until a caller assigns it.
Imports System.Drawing
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxHomeHistory.Editor


    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration
            ' The title caption is fixed. The subtitle gets no caption here, so it stays blank
            ' until a caller sets one.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Tax Home Details"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            ' Only Close carries a Name and no security group. Save and Delete are flagged as data
            ' actions and bound to the group.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            CountryIDComboBox = New ComboBox With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
            CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Country, start date and taxpayer/spouse type use the Write design permission, while
            ' end date uses ReadWrite; keep that split when adding inputs. Each required input's
            ' label ends in an asterisk to match IsRequired.
            CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            CountryIDComboBox_Label = New Label With {.Caption = "Country: *"}
            CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' End date is a nullable Date and not required, so it can stay blank. Its display
            ' format "dd MMM yyyy" differs from the start date picker's "dd/MM/yyyy".
            EndDateTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "EndDateTextBox", .Height = 23, .FormatString = "dd MMM yyyy"}
            EndDateTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            EndDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            EndDateTextBox_Label = New Label With {.Caption = "End Date:"}
            EndDateTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' CDate parses the bound strings with the current culture. Both use 01 for day and
            ' month, so they give the same date under day-first or month-first settings.
            StartDateDatePicker = New DatePicker With {.Name = "StartDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
            StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
            StartDateDatePicker_Label = New Label With {.Caption = "Start Date: *"}
            StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
            TSJTypeIDComboBox_Label = New Label With {.Caption = "Taxpayer or Spouse: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' AppScreenID starts with a fixed value. The other context properties start as Nothing, so
        ''' "not set" stays distinct from zero or False.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5841
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        Public Property ClientID As Integer? = Nothing
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxHomeHistoryFullName As String = Nothing
        Public Property TaxHomeHistoryID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' These flags are nullable: Nothing means not yet known, which differs from False.
        ''' </summary>
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property CountryIDComboBox_Label As Label
        Public Property CountryIDComboBox As ComboBox
        Public Property EndDateTextBox_Label As Label
        Public Property EndDateTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property StartDateDatePicker_Label As Label
        Public Property StartDateDatePicker As DatePicker
        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox

    End Class

End Namespace
