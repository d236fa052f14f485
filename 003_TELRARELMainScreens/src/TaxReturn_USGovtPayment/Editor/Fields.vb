' Builds the editor's controls and holds the screen state that DataBinder fills and Main_Save
' reads. The constructor creates the header labels, the Save and Close buttons, and the answer
' combo box with its label. The Close button is named CancelButton, which
' Configuration.IsCancelButtonActive compares against the active control. TaxReturnID is copied
' from the spawn parameters on first refresh and replaced by the save result's return value.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_USGovtPayment.Editor
Public Class Fields
  Implements IFields

#Region " Class Level Variables "
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Public Properties "

#Region " Implements IFields "

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    Public Property AppScreenID As Integer? = 4919

    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button

    ''' <summary>
    ''' These nullable flags stay Nothing until RefreshControls sets them to False on first
    ''' initialisation, then reads them from the cache row whenever TaxReturnID has a value.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


#Region " Public Property USGovtPaymentYNAnswerIDComboBox_Label As  Labels.Label "
    Public Property USGovtPaymentYNAnswerIDComboBox_Label As  Labels.Label

#End Region

    Public Property USGovtPaymentYNAnswerIDComboBox As ComboBoxes.ComboBox


#End Region

#Region " Public Sub New(ByVal configuration As Configuration) "
    Public Sub New(configuration As Configuration)

      ' cache reference to configuration object
      _cfg = configuration

      HeaderPanelTitleLabel = New Labels.Label With { _
        .Font = StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "US Government Payments"}

      HeaderPanelSubTitleLabel = New Labels.Label With { _
        .Font = StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow}

      'Button
      MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      ' Configuration.ShowScreen makes this button the dialog's AcceptButton, so Enter normally
      ' clicks Save.
      MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      
      ' fields
      USGovtPaymentYNAnswerIDComboBox = New ComboBoxes.ComboBox With {
          .Name = "USGovtPaymentYNAnswerIDComboBox",
          .Height = 23}
     ' The combo, its label and Save share one security group, which
     ' Configuration.ApplyInitialPermissions applies to each; only the combo also gets a ReadOnly
     ' design permission type.
     USGovtPaymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
     USGovtPaymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
     USGovtPaymentYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "US Government Payments?:"}
     USGovtPaymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub
#End Region

End Class
End Namespace
