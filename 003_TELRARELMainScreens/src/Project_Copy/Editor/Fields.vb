' Creates and holds every control of the project rollover editor, plus the values they stand for.
' The constructor builds header labels, save and close buttons, a client selector with its label
' and button, and two tax year combo boxes with labels. Controller then hooks their events and
' DataBinder fills them. ClientID and ProjectID carry the data behind the visible text, because
' the selector shows a client name, not the ID.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Main.Screens.SelectorForm
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Project_Copy.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Main Controls "

    Private ReadOnly _cfg As Configuration

#Region " IFields Interface Properties & Fields "

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4744

#End Region

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Nothing means no project yet. Main_Save sets it from the copy result and an uninitialised
    ''' refresh clears it; DataBinder reads client and years from cache only when it has a value.
    ''' </summary>
    Public Property ProjectID As Integer? = Nothing

#End Region

#Region " Screen Specific Controls "

    ''' <summary>
    ''' Configuration creates Fields before the controller, which adds handlers to these controls.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Project Rollover"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and the client selector button are marked IsDataAction; the close button is not.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        MainSaveButton.ControlPermissions.SecurityGroup = "Project Copy"

        ClientIDSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = ">>", .IsDataAction = True
        }
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Project Copy"

        ClientIDSelector = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ClientIDSelector"
        }
        ClientIDSelector.ControlPermissions.SecurityGroup = "Project Copy"
        ' The selector and the two year lists also get design permission types, _02_View and
        ' _01_Hide. The labels, save button and selector button set only the security group, and
        ' the close button sets neither.
        ClientIDSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType._02_View

        ClientIDSelector_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Client:"
        }
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Project Copy"

        CopyFromTaxYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "CopyFromTaxYearComboBox",
            .Height = 23
        }
        CopyFromTaxYearComboBox.ControlPermissions.SecurityGroup = "Project Copy"
        CopyFromTaxYearComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType._01_Hide
        CopyFromTaxYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Copy From Tax Year:"
        }
        CopyFromTaxYearComboBox_Label.ControlPermissions.SecurityGroup = "Project Copy"

        CopyToTaxYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "CopyToTaxYearComboBox",
            .Height = 23
        }
        CopyToTaxYearComboBox.ControlPermissions.SecurityGroup = "Project Copy"
        CopyToTaxYearComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType._01_Hide
        CopyToTaxYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Copy To Tax Year:"
        }
        CopyToTaxYearComboBox_Label.ControlPermissions.SecurityGroup = "Project Copy"

    End Sub

    Public Property ClientIDSelector_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ClientIDSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ClientIDSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Holds the client ID itself. Main_Save sends this value, and ClientIDSelector_SetDisplayValue
    ''' turns it into the name shown in ClientIDSelector.
    ''' </summary>
    Public Property ClientID As Integer?

    Public Property CopyFromTaxYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Both year lists are filled from the same calendar year query; their SelectedValue goes
    ''' straight to the copy as the from and to years.
    ''' </summary>
    Public Property CopyFromTaxYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property CopyToTaxYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CopyToTaxYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

#End Region

End Class
End Namespace
