' Creates and holds the controls of an editor screen for a tax return's last tax file year. The
' screen has a header title and subtitle, Close and Save buttons, a multi-line notes box and two
' combo boxes, each input with its own label. The constructor builds every control and sets its
' caption, size and permissions, and the properties expose the controls through IFields. The Save
' button, the inputs and their labels all carry the same security group string, but only the
' inputs also get the Edit design permission type.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.CollectionControls
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_LastTaxFileYear.Editor
Public Class Fields
    Implements IFields

    ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Header Panel
        Me.HeaderPanelTitleLabel = New Labels.Label() With
        {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Last Tax Return"
        }

        ' The subtitle gets only a font and colour here. Unlike the title, it has no caption.
        Me.HeaderPanelSubTitleLabel = New Labels.Label() With
        {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' Action Buttons
        Me.MainCancelButton = New Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Only Save is flagged as a data action and tied to the security group. Close gets a fixed
        ' Name but has no permission settings. Neither button takes a default tab stop.
        Me.MainSaveButton = New Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Controls

        Me.LastTaxFileYearTextTextBox = New TextBoxes.NonMaskedTextBox() With {.Name = "LastTaxFileYearTextTextBox", .MaxLength = 255, .IsMultiLine = True, .Height = 23}
        ' The notes box is multi-line and capped at 255 characters.
        Me.LastTaxFileYearTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Inputs get both the group and the Edit design permission type, while their labels below
        ' get only the group.
        Me.LastTaxFileYearTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.LastTaxFileYearTextTextBox_Label = New Labels.Label() With {.Caption = "Last Tax Return Notes:"}
        Me.LastTaxFileYearTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The control Name strings match the property names. SCREENDATA keeps a separate cache
        ' item for each of the two combo boxes.
        Me.LastTaxFileYearTypeIDComboBox = New ComboBoxes.ComboBox() With {.Name = "LastTaxFileYearTypeIDComboBox", .Height = 23}
        Me.LastTaxFileYearTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.LastTaxFileYearTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.LastTaxFileYearTypeIDComboBox_Label = New Labels.Label() With {.Caption = "Last Tax File Year:"}
        Me.LastTaxFileYearTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.TaxFileByIDComboBox = New ComboBoxes.ComboBox() With {.Name = "TaxFileByIDComboBox", .Height = 23}
        Me.TaxFileByIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.TaxFileByIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.TaxFileByIDComboBox_Label = New Labels.Label() With {.Caption = "Last Tax Return Prepared By:"}
        Me.TaxFileByIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub


    ' Header Panel
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label, so it stays Nothing until something assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ' Screen Configuration
    Public Property AppScreenID As Integer? = 4851

    ' Action Buttons
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button

    ' Filter Fields

    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' None of these filter values is set by the constructor. Each one holds Nothing until a caller
    ''' assigns it.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property WorkflowTypeID As Integer? = Nothing

    ' Input Controls

    Public Property LastTaxFileYearTextTextBox_Label As Labels.Label
    Public Property LastTaxFileYearTextTextBox As TextBoxes.NonMaskedTextBox
    Public Property LastTaxFileYearTypeIDComboBox_Label As Labels.Label
    Public Property LastTaxFileYearTypeIDComboBox As ComboBoxes.ComboBox
    Public Property TaxFileByIDComboBox_Label As Labels.Label
    Public Property TaxFileByIDComboBox As ComboBoxes.ComboBox

End Class
End Namespace
