' Creates and holds the health editor's controls and bound values: header labels, Save and Close
' buttons, and the yes/no combo box with its label. The constructor builds each control with fixed
' fonts, captions and heights. DataBinder later fills the combo box and the nullable ID and flag
' properties. The Save button, the combo box and its label share one security group.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Memos
Imports RalnoRo.WinForms.Controls.Misc
Imports RalnoRo.WinForms.Controls.Grid
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_Health.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Affordable Care Act"
        }
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Only the Save button is flagged as a data action.
        MainSaveButton = New Button() With {
                        .IsDataAction = True,
                        .Caption = "&Save",
                        .Height = 29,
                        .DefaultTabStop = False
        }
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        HealthYNAnswerIDComboBox = New ComboBox() With {.Name = "HealthYNAnswerIDComboBox", .Height = 23}
        HealthYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo box's design permission is ViewOnly. Its label sets only the security group.
        HealthYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly

        HealthYNAnswerIDComboBox_Label = New Label() With {.Caption = "Affordable Care Act?:"}

        HealthYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

#Region "Constructor and Destructors"

#End Region

#Region "    Screen Fields"
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor doesn't create this label, so it stays Nothing unless it is assigned
    ''' elsewhere.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4849

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' These nullable values stay Nothing until DataBinder.RefreshControls runs. On its first pass
    ''' it sets the two flags to False and then fills all four values from the loaded row.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property HealthYNAnswerIDComboBox_Label As Label
    Public Property HealthYNAnswerIDComboBox As ComboBox

#End Region

End Class
End Namespace
