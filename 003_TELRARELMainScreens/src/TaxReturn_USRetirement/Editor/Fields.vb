' Builds the controls and value holders for the US retirement income screen, which DataBinder
' fills from the cache and reads when saving. The constructor creates the header labels, both
' buttons, the combo box and its label, and attaches permission settings. The nullable ID and flag
' properties start as Nothing until a refresh loads them. The header labels are exposed through
' the IFields interface.
Namespace TaxReturn_USRetirement.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration
    
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 4853
    
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These nullable values stay Nothing until DataBinder.RefreshControls loads a record that has
    ''' a TaxReturnID.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    
    Public Property IsNotValidNationality As Boolean? = Nothing
    
    Public Property TaxReturnID As Integer? = Nothing
    
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    
    Public Property USRetirementYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    
    Public Property USRetirementYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    
    Public Sub New(ByVal configuration As Configuration)

        Me._cfg = configuration

        'Initialise all the controls in the Fields class

        'Header panel

        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
            .ForeColor = Color.White,
            .Caption = "US Retirement or Social Security Income"
            }

        ' The subtitle gets no caption here, unlike the title label.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
            .ForeColor = Color.Yellow
            }

        'Main panel

        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }
        
        ' Unlike the cancel button, the save button is marked as a data action and placed in the
        ' permission group, and it is given no Name.
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        
        ' Items are not set here; DataBinder.RefreshControls initialises them from the YNAnswer
        ' list and selects the cached answer.
        Me.USRetirementYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "USRetirementYNAnswerIDComboBox",
            .Height = 23
        }
        
        Me.USRetirementYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Only the combo box receives a design permission type of write access; the save button
        ' and the label get just the security group.
        Me.USRetirementYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.WriteAccess
        
        Me.USRetirementYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "US Retirement or Social Security Income?:"
        }
        
        Me.USRetirementYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        
    End Sub
    
End Class
End Namespace
