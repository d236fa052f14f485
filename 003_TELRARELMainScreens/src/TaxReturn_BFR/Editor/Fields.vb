' Creates and holds the editor's controls together with the record values loaded for it, which the
' controller and binder reach through the Configuration. The constructor builds the header labels,
' the save and close buttons and the two yes/no combo boxes with their labels. It places the save
' button, both combo boxes and their labels in the same security group. The nullable record
' properties start as Nothing until DataBinder fills them.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base

Namespace TaxReturn_BFR.Editor
  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4867
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property ClientID As Integer? = Nothing
    Public Property FEIE_IsYes As Boolean? = Nothing
    Public Property HasProformaData As Boolean? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property SpouseFEIE_IsYes As Boolean? = Nothing
    ''' <summary>
    ''' Nothing means a new return; DataBinder then clears the screen cache and skips every read
    ''' from it.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing

#Region " Custom Screen Fields "

    'BFRYNAnswerID
    Public Property BFRYNAnswerIDComboBox_Label As Label
    ''' <summary>
    ''' Its SelectedValueChanged is wired up by Controller, and its SelectedValue is passed as an
    ''' argument when saving.
    ''' </summary>
    Public Property BFRYNAnswerIDComboBox As ComboBox

    'SpouseBFRYNAnswerID
    Public Property SpouseBFRYNAnswerIDComboBox_Label As Label
    Public Property SpouseBFRYNAnswerIDComboBox As ComboBox

#End Region

    Public Sub New(ByVal configuration As Configuration)
      MyBase.New()
      _cfg = configuration

      'HeaderPanel
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Bona Fide Residence (BFR)"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      'Main Controls
      MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

#Region " Custom Screen Controls "
      BFRYNAnswerIDComboBox = New ComboBox With {.Name = "BFRYNAnswerIDComboBox", .Height = 23}
      BFRYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Only the combo boxes set a design permission type; their labels carry the security group
      ' alone.
      BFRYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      BFRYNAnswerIDComboBox_Label = New Label With {.Caption = "Claimed BFR Last Year?:"}
      BFRYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SpouseBFRYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseBFRYNAnswerIDComboBox", .Height = 23}
      SpouseBFRYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SpouseBFRYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      SpouseBFRYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Claimed BFR Last Year?:"}
      SpouseBFRYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

    End Sub
  End Class
End Namespace
