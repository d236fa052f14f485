' Creates and holds the header labels, the Close and Save buttons and the import progress text box
' that the editor view places into its layout. The constructor builds each control with its font,
' colour, caption and height, and the properties hand them to the view and to the IFields
' contract.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ExcelImport_ExchangeRate.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Sub New(configuration As Configuration)

        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Import Annual Exchange Rates File"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

        'Main Buttons
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Save is tied to the "Admin" security group through its control permissions, as is the
        ' progress text box below.
        MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

        ' Height 23 fits the 29-high row the view gives this box: 29 minus the cell's 6-pixel
        ' bottom padding leaves 23.
        ImportProgressTextBox = New NonMaskedTextBox With {.Name = "ImportProgressTextBox", .Height = 23}
        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Admin"
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 5849
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property ImportProgressTextBox As NonMaskedTextBox

End Class
End Namespace
