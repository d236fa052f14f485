' Holds the editor's controls and the record values loaded with them, for use by DataBinder,
' Controller and the business logic. The constructor creates the header labels, the close and save
' buttons, and the notes and yes/no answer controls with their labels. Apart from the cancel
' button and the header labels, every control it creates is placed under the "TDO Submissions"
' security group. ClientID, IsNotValidNationality, TaxReturnID, TaxReturnStatusID_IsFinal and
' VersionNo are plain values rather than controls; DataBinder fills them from the cached record
' and sets them back to Nothing or False on first load.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_NonUSFund.Editor
  Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 4846

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Nullable so Nothing means no record value has been loaded yet.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    Public Property IsNotValidNationality As Boolean? = Nothing

    ''' <summary>
    ''' Passed to the data-layer save and replaced by its return value, so it decides which record
    ''' is loaded and saved.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing

    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property VersionNo As Integer? = Nothing

    Public Property NonUSFundNotesTextBox_Label As Label

    Public Property NonUSFundNotesTextBox As NonMaskedTextBox

    Public Property NonUSFundYNAnswerIDComboBox_Label As Label

    Public Property NonUSFundYNAnswerIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title caption is fixed here, while the subtitle is created without any caption.
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Funds, ETFs, Unit Trusts"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      ' Only the save button is marked as a data action.
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Multi-line with a large maximum length, though created at single-row height.
      NonUSFundNotesTextBox = New NonMaskedTextBox With {.Name = "NonUSFundNotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
      NonUSFundNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Only the two edit controls get a design permission type; their labels and the save button
      ' get just the security group.
      NonUSFundNotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Accessible
      NonUSFundNotesTextBox_Label = New Label With {.Caption = "Fund Notes:"}
      NonUSFundNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      NonUSFundYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSFundYNAnswerIDComboBox", .Height = 23}
      NonUSFundYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NonUSFundYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Accessible
      NonUSFundYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Funds, ETFs, Unit Trusts?:"}
      NonUSFundYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

  End Class
End Namespace
