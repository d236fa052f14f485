Namespace TaxReturn_FBARAsset.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Fields "
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4878
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property ClientID As Integer?
    Public Property IsNotValidNationality As Boolean?

    'Passed in via the spawnParameters
    Public Property TaxReturnID As Integer?
    Public Property TaxReturnStatusID_IsFinal As Boolean?
    Public Property VersionNo As Integer?

    Public Property FBARAssetYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FBARAssetYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FBARFiledYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FBARFiledYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FBARFilingReqYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FBARFilingReqYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ForeignAccountYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ForeignAccountYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

#End Region

#Region " Designer Generated Code "

    Public Sub New(configuration As Configuration)
        MyBase.New()

        _cfg = configuration

        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Foreign Financial Accounts"
        }
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        Dim cancelButton As New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close"
        }
        cancelButton.Height = 29
        cancelButton.DefaultTabStop = False
        Me.MainCancelButton = cancelButton

        Dim saveButton As New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save"
        }
        saveButton.Height = 29
        saveButton.DefaultTabStop = False
        Me.MainSaveButton = saveButton
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim assetComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "FBARAssetYNAnswerIDComboBox"
        }
        assetComboBox.Height = 23
        Me.FBARAssetYNAnswerIDComboBox = assetComboBox
        Me.FBARAssetYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FBARAssetYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Me.FBARAssetYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Above Foreign Asset Threshold?:"
        }
        Me.FBARAssetYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Dim filedComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "FBARFiledYNAnswerIDComboBox"
        }
        filedComboBox.Height = 23
        Me.FBARFiledYNAnswerIDComboBox = filedComboBox
        Me.FBARFiledYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FBARFiledYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Me.FBARFiledYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Has Filed FBAR?:"
        }
        Me.FBARFiledYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Dim filingReqComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "FBARFilingReqYNAnswerIDComboBox"
        }
        filingReqComboBox.Height = 23
        Me.FBARFilingReqYNAnswerIDComboBox = filingReqComboBox
        Me.FBARFilingReqYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FBARFilingReqYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Me.FBARFilingReqYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Telrarel to File FBAR?:"
        }
        Me.FBARFilingReqYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Dim foreignAccountComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ForeignAccountYNAnswerIDComboBox"
        }
        foreignAccountComboBox.Height = 23
        Me.ForeignAccountYNAnswerIDComboBox = foreignAccountComboBox
        Me.ForeignAccountYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.ForeignAccountYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Me.ForeignAccountYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Foreign Financial Accounts?:"
        }
        Me.ForeignAccountYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub
#End Region

End Class
End Namespace
