' Holds the editor's state values and builds its controls. The constructor sets the screen ID,
' nulls the record values, and creates the header labels, the Save and Close buttons, and the two
' combo boxes with their captions. It assigns the Save button, both combos and their labels to the
' same security group. DataBinder reads and writes these properties during refresh and save, and
' Controller subscribes to the buttons and combos.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_USPartnership.Editor

  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Constructor"


    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)

      ' set method references
      _cfg = configuration

      ' initialise to default values
      AppScreenID = 4861
      ' Record values start as Nothing; DataBinder's first refresh resets them to its own defaults
      ' and then to the loaded row.
      ClientID = Nothing
      IsNotValidNationality = Nothing
      TaxReturnID = Nothing
      TaxReturnStatusID_IsFinal = Nothing
      VersionNo = Nothing

      ' The header title uses a 14-point white font with a fixed caption; the subtitle is 12-point
      ' yellow and gets no caption here.
      HeaderPanelTitleLabel = New Controls.Labels.Label With
              {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "US Partnership, Company or Trust"
              }
      HeaderPanelSubTitleLabel = New Controls.Labels.Label With
              {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
              }

      MainCancelButton = New Controls.Buttons.Button With
       {
         .Name = "CancelButton",
         .Caption = "&Close",
         .Height = 29,
         .DefaultTabStop = False
       }

      ' Save is the only button flagged IsDataAction and the only one given a security group;
      ' Close has neither.
      MainSaveButton = New Controls.Buttons.Button With
       {
         .IsDataAction = True,
         .Caption = "&Save",
         .Height = 29,
         .DefaultTabStop = False
       }

      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


      USPartnershipScheduleK1AvailabilityTypeIDComboBox = New Controls.ComboBoxes.ComboBox With
       {
         .Name = "USPartnershipScheduleK1AvailabilityTypeIDComboBox",
         .Height = 23
       }
      USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Both combo boxes are marked Mandatory in their design permissions and share the Save
      ' button's security group; their labels share the group too.
      USPartnershipScheduleK1AvailabilityTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Mandatory

      USPartnershipScheduleK1AvailabilityTypeIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Schedule K-1 Available?:"}
      USPartnershipScheduleK1AvailabilityTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      USPartnershipYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox With
       {
         .Name = "USPartnershipYNAnswerIDComboBox",
         .Height = 23
       }
      USPartnershipYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USPartnershipYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Mandatory

      USPartnershipYNAnswerIDComboBox_Label = New Controls.Labels.Label With {.Caption = "US Company, Partnership or Trust?:"}
      USPartnershipYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub


#End Region

    Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer?
    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button

    Public Property ClientID As Integer?

    ''' <summary>
    ''' Nullable Booleans, so these can be unset (Nothing) as in the constructor, unlike the False
    ''' that DataBinder assigns on first refresh.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean?
    Public Property TaxReturnID As Integer?
    Public Property TaxReturnStatusID_IsFinal As Boolean?
    Public Property VersionNo As Integer?


    Public Property USPartnershipScheduleK1AvailabilityTypeIDComboBox_Label As Controls.Labels.Label
    Public Property USPartnershipScheduleK1AvailabilityTypeIDComboBox As Controls.ComboBoxes.ComboBox
    Public Property USPartnershipYNAnswerIDComboBox_Label As Controls.Labels.Label
    Public Property USPartnershipYNAnswerIDComboBox As Controls.ComboBoxes.ComboBox

  End Class


End Namespace
