' Holds the controls and bound values of the US student loan interest editor. The constructor
' builds the header labels, the Close and Save buttons and the yes/no combo with its label. It
' also assigns them to a security group. DataBinder reads and writes these properties during
' refresh and save.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_USStudentLoan.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Fixed screen identifier, set here and not changed in this class.
        ''' </summary>
        Property AppScreenID As Integer? = 4864
        Property MainSaveButton As Button
        Property MainCancelButton As Button

        ''' <summary>
        ''' The four values start as Nothing and are filled from the loaded row by RefreshControls.
        ''' That method sets the two flags to False before loading.
        ''' </summary>
        Property ClientID As Integer? = Nothing
        Property IsNotValidNationality As Boolean? = Nothing
        Property TaxReturnID As Integer? = Nothing
        Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Property USStudentLoanYNAnswerIDComboBox_Label As Label
        Property USStudentLoanYNAnswerIDComboBox As ComboBox

        Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "US Student Loan Interest"
            }

            ' The subtitle gets only styling here and no caption.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The Cancel button is named here and has no security group, so only Save carries the
            ' data-action flag and the permission.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            USStudentLoanYNAnswerIDComboBox = New ComboBox With {.Name = "USStudentLoanYNAnswerIDComboBox", .Height = 23}
            USStudentLoanYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The combo gets a read-only design permission on top of the shared security group.
            USStudentLoanYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            USStudentLoanYNAnswerIDComboBox_Label = New Label With {.Caption = "US Student Loan Interest?:"}
            USStudentLoanYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class

End Namespace
