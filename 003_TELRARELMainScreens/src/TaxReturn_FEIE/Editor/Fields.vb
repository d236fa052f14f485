' Builds and holds the controls and scalar values the FEIE editor works with: header labels, Save
' and Close buttons, two yes/no answer combo boxes and two claim-year combo boxes, each with a
' caption label. The constructor creates every control with its size, caption and permission
' settings. DataBinder later fills the combos and nullable scalars through the shared
' configuration, and reads the combo selections back when saving.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Security

Namespace TaxReturn_FEIE.Editor
''' Presentation layer fields class (outside the Windows Form)
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' These three header labels satisfy IFields; the constructor creates only the title and the
    ''' subtitle.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Int32? = 4866

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These hold scalar state copied from the stored record by RefreshControls. On first open they
    ''' are set to Nothing or False, and they stay that way while there is no TaxReturnID. Main_Save
    ''' sends TaxReturnID and then replaces it with the saved row's ID.
    ''' </summary>
    Public Property ClientID As Int32? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property IsProformaFEIE As Boolean? = Nothing
    Public Property IsProformaSpouseFEIE As Boolean? = Nothing
    Public Property TaxReturnID As Int32? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Int32? = Nothing

    ''' <summary>
    ''' Each combo box is paired with a caption label. DataBinder loads option lists into the four
    ''' combos and passes their selections to the save call.
    ''' </summary>
    Public Property FEIEYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FEIEYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property SpouseFEIEYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SpouseFEIEYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property FEIEYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FEIEYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property SpouseFEIEYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SpouseFEIEYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Foreign Earned Income Exclusion"}

        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow}

        ' Both buttons are 29 high with DefaultTabStop off. Only Save is flagged IsDataAction and
        ' given a security group, and only Close is given a Name.
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close"}
        Me.MainCancelButton.Height = 29
        Me.MainCancelButton.DefaultTabStop = False

        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save"}
        Me.MainSaveButton.Height = 29
        Me.MainSaveButton.DefaultTabStop = False

        ' The Save button, every combo box and every caption label get this same security group
        ' string.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.FEIEYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FEIEYNAnswerIDComboBox"}
        Me.FEIEYNAnswerIDComboBox.Height = 23
        Me.FEIEYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Design permission is Editable for all four combos. For the two year combos only,
        ' DataBinder also sets a dependency permission on every refresh: Editable when a
        ' TaxReturnID exists, NotAccessible otherwise.
        Me.FEIEYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.FEIEYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Foreign Earned Income Exclusion?:"}
        Me.FEIEYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SpouseFEIEYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SpouseFEIEYNAnswerIDComboBox"}
        Me.SpouseFEIEYNAnswerIDComboBox.Height = 23
        Me.SpouseFEIEYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SpouseFEIEYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.SpouseFEIEYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Spouse FEIE?:"}
        Me.SpouseFEIEYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The year combo's options come from the calendar-year query keyed by TaxReturnID, with
        ' CALENDARYEAR used as both the value field and the display field.
        Me.FEIEYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FEIEYearComboBox"}
        Me.FEIEYearComboBox.Height = 23
        Me.FEIEYearComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FEIEYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.FEIEYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Last FEIE Claim Year:"}
        Me.FEIEYearComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SpouseFEIEYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SpouseFEIEYearComboBox"}
        Me.SpouseFEIEYearComboBox.Height = 23
        Me.SpouseFEIEYearComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SpouseFEIEYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Me.SpouseFEIEYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Spouse Last FEIE Claim Year:"}
        Me.SpouseFEIEYearComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

End Class
End Namespace
