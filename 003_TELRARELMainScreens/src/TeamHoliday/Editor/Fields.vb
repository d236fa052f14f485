' Builds every control of the team holiday editor and exposes them as properties that DataBinder
' reads and writes and Controller subscribes to. It sets each control's caption, size, required
' flag and permission group. It also holds the current record key, which starts as Nothing for a
' new record. The configuration is passed in and kept, though no member here reads it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Helpers.ScreenSpecifics
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Memos
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.FileSelectors
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers


Namespace TeamHoliday.Editor


#Region " Fields "

  Public Class Fields
    Implements IFields

#Region " Variable Declarations "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Construction "

    ''' <summary>
    ''' New Fields for TeamHoliday Editor.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration

      ' The header title has a fixed caption. The subtitle gets only its font and colour here.
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Public Holiday"}
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
      ' Unlike the Save and Delete buttons, this one has a Name and is not marked as a data
      ' action.
      MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ' Save and Delete share the same security group as the input controls and their labels.
      MainSaveButton.ControlPermissions.SecurityGroup = "User Data Admin"
      MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
      MainDeleteButton.ControlPermissions.SecurityGroup = "User Data Admin"

      ' The date is required and kept within fixed bounds. The format shows a two-digit day, an
      ' abbreviated month name and a four-digit year.
      HolidayDateDatePicker = New DatePicker With {
      .Name = "HolidayDateDatePicker",
      .IsRequired = True,
      .MinValue = CDate("01/01/1900"),
      .MaxValue = CDate("01/01/2050"),
      .FormatString = "dd MMM yyyy",
      .Height = 23
      }
      HolidayDateDatePicker.ControlPermissions.SecurityGroup = "User Data Admin"
      ' The three input controls set a role design permission type, but the labels and buttons set
      ' only a security group.
      HolidayDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Role
      ' The asterisk in each caption marks a field whose control has IsRequired set.
      HolidayDateDatePicker_Label = New Label() With {
        .Caption = "Holiday Date: *"
      }
      HolidayDateDatePicker_Label.ControlPermissions.SecurityGroup = "User Data Admin"

      ' The 50-character limit caps the name that Main_Save sends to the data layer.
      HolidayNameTextBox = New NonMaskedTextBox With {
      .Name = "HolidayNameTextBox",
      .IsRequired = True,
      .MaxLength = 50,
      .Height = 23
      }
      HolidayNameTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
      HolidayNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Role
      HolidayNameTextBox_Label = New Label() With {
        .Caption = "Holiday Name: *"
      }
      HolidayNameTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"

      ' The list items are not set here; DataBinder fills them from the location cache using the
      ' LOCATIONID and LOCATIONNAME columns.
      LocationIDComboBox = New ComboBox With {
      .Name = "LocationIDComboBox",
      .IsRequired = True,
      .Height = 23
      }
      LocationIDComboBox.ControlPermissions.SecurityGroup = "User Data Admin"
      LocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Role
      LocationIDComboBox_Label = New Label() With {
        .Caption = "Work Location: *"
      }
      LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"

    End Sub

#End Region

#Region " Fields "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Property AppScreenID As Integer? = 4738

    Property MainSaveButton As Button
    Property MainCancelButton As Button
    Property MainDeleteButton As Button


    ' The primary key for this screen - taken from the DAL(TeamHoliday) if present in the model.
    Property TeamHolidayID As Integer? = Nothing


#End Region

#Region " Page: Form Fields "
    ''' <summary>
    ''' Each input control is paired with a caption label that carries the same security group.
    ''' </summary>
    Property HolidayDateDatePicker_Label As Label
    Property HolidayDateDatePicker As DatePicker

    Property HolidayNameTextBox_Label As Label
    Property HolidayNameTextBox As NonMaskedTextBox

    Property LocationIDComboBox_Label As Label
    Property LocationIDComboBox As ComboBox


#End Region

  End Class

#End Region


End Namespace
