' Creates and holds the controls and plain values of the engagement letter currency editor, and
' exposes them to the shared Configuration and DataBinder. The constructor builds the header
' labels, the close and save buttons, and an input control with a caption label for each of
' calendar year, client name and currency. All of these except the title labels join the
' "Engagement Letters" security group. DataBinder fills the values when the screen refreshes and
' writes the ID back after a save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces

Namespace EngagementLetter.Editor

  Public Class Fields : Implements IFields

    Private ReadOnly _cfg As Configuration

    Sub New(configuration As Configuration)
      Me._cfg = configuration

      With Me
        Me.HeaderPanelTitleLabel = New Controls.Labels.Label With {
          .Font = Helpers.StyleHelper.GetFont(14),
          .ForeColor = System.Drawing.Color.White,
          .Caption = "Edit Engagement Letter Currency"
        }
        Me.HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
          .Font = Helpers.StyleHelper.GetFont(12),
          .ForeColor = Drawing.Color.Yellow
        }
        Me.MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' IsDataAction marks this button as a data-changing action, unlike the close button.
        Me.MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Engagement Letters"

        ' "d0" is the integer format with no minimum digit count, so a year such as 2024 shows as
        ' plain digits.
        Me.CalendarYearTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "CalendarYearTextBox", .FormatString = "d0", .Height = 23}
        Me.CalendarYearTextBox.ControlPermissions.SecurityGroup = "Engagement Letters"
        ' Both text boxes are designed as Editable, while the currency combo box is designed as
        ' Selectable.
        Me.CalendarYearTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Me.CalendarYearTextBox_Label = New Controls.Labels.Label With {.Caption = "Calendar Year:"}
        Me.CalendarYearTextBox_Label.ControlPermissions.SecurityGroup = "Engagement Letters"
        Me.ClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
        Me.ClientNameTextBox.ControlPermissions.SecurityGroup = "Engagement Letters"
        Me.ClientNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Me.ClientNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Client:"}
        Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Engagement Letters"
        Me.CurrencyIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .Height = 23}
        Me.CurrencyIDComboBox.ControlPermissions.SecurityGroup = "Engagement Letters"
        Me.CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Selectable
        Me.CurrencyIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Currency:"}
        Me.CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "Engagement Letters"
      End With
    End Sub

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Required by IFields but not created in this constructor, so it stays Nothing unless set
    ''' elsewhere.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 5354

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Hidden state with no control: filled from the loaded row when a letter ID exists, and
    ''' otherwise left Nothing.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    ''' <summary>
    ''' When Nothing, DataBinder loads no row and Main_Save sends Nothing. A successful save
    ''' replaces it with the data layer's return value.
    ''' </summary>
    Public Property EngagementLetterID As Integer? = Nothing

    Public Property EngagementLetterName As String = Nothing

    ''' <summary>
    ''' Holds the currency stored on the letter at the last refresh, kept separately from the combo
    ''' box's current selection.
    ''' </summary>
    Public Property PrevCurrencyID As Integer? = Nothing

    Public Property CalendarYearTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property CalendarYearTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

    Public Property ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


  End Class

End Namespace
