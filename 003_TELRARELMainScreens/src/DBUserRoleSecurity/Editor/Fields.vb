Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUserRoleSecurity.Editor

''' <summary>
''' Builds every header and screen control for the role permission editor and exposes them through
''' IFields. Each editable control and each label is tied to the System security group.
''' </summary>
Public Class Fields
    Implements IFields


    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Builds the controls only and attaches no event handlers. Controller, created after Fields,
    ''' hooks MainSaveButton.Click, MainCancelButton.Click and
    ''' PermissionTypeIDComboBox.SelectedValueChanged to BusinessLogic, so these instances must not
    ''' be replaced once it has run.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Role Permission"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainCancelButton -----------------------------------------------------------------------------------------------
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'MainSaveButton -------------------------------------------------------------------------------------------------
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' MainCancelButton gets no ControlPermissions. The save button, flagged IsDataAction, is
        ' tied to the Admin group like every other input control and label here.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'UserRoleNameTextBox ---------------------------------------------------------------------------------
        UserRoleNameTextBox = New NonMaskedTextBox With {.Name = "UserRoleNameTextBox", .Height = 23}
        ' The name boxes only display text. DataBinder.RefreshControls fills them from the spawn
        ' DataRow or the cached record, and Main_Save sends UserRoleID and SecurityGroupID rather
        ' than these values.
        With UserRoleNameTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.NoInput
        End With
        'UserRoleNameTextBox_Label ---------------------------------------------------------------------------
        UserRoleNameTextBox_Label = New Label With {.Caption = "Role:"}
        ' Labels get the group but no DesignPermissionType, unlike the input controls beside them.
        With UserRoleNameTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'SecurityGroupNameTextBox ----------------------------------------------------------------------------
        SecurityGroupNameTextBox = New NonMaskedTextBox With {.Name = "SecurityGroupNameTextBox", .Height = 23}
        ' This has the same display-only setup as the role name. Once a record ID exists,
        ' GetScreenSubTitle joins both values as role - group.
        With SecurityGroupNameTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.NoInput
        End With
        'SecurityGroupNameTextBox_Label ----------------------------------------------------------------------
        SecurityGroupNameTextBox_Label = New Label With {.Caption = "Security Group:"}
        With SecurityGroupNameTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'PermissionTypeIDComboBox ----------------------------------------------------------------------------
        PermissionTypeIDComboBox = New ComboBox With {.Name = "PermissionTypeIDComboBox", .Height = 23}
        ' This is the only value the user picks. RefreshControls loads its items from the
        ' permission type cache, using PERMISSIONTYPEID as value and PERMISSIONTYPENAME as text,
        ' and Main_Save passes its SelectedValue to the data layer.
        With PermissionTypeIDComboBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'PermissionTypeIDComboBox_Label ----------------------------------------------------------------------
        PermissionTypeIDComboBox_Label = New Label With {.Caption = "Permission:"}
        With PermissionTypeIDComboBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

    End Sub

#Region " Header "

    ''' <summary>
    ''' View.CreateScreen places the title and subtitle labels in the two 32-high header rows.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' The buttons sit outside IFields. View puts them in the footer, and Controller routes their
    ''' clicks.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#Region " Screen - Entity Fields "

    ''' <summary>
    ''' Nothing means a new record. RefreshControls sets it from SpawnParameters only on the first
    ''' load, and Main_Save replaces it with the saved record's ID. While it has a value,
    ''' RefreshControls reads every field from the cached record.
    ''' </summary>
    Public Property DBUserRoleSecurityID As Integer? = Nothing
    ''' <summary>
    ''' These keys have no control of their own. For a new record they come from the spawn DataRow,
    ''' otherwise from the cached record, and Main_Save sends them as they are.
    ''' </summary>
    Public Property UserRoleID As Integer? = Nothing
    Public Property SecurityGroupID As Integer? = Nothing

#End Region

#Region " Screen "
    ''' <summary>
    ''' Each label and control pair here fills one row of View.GetMainPanel, in this order.
    ''' </summary>
    Public Property UserRoleNameTextBox_Label As Label
    Public Property UserRoleNameTextBox As NonMaskedTextBox
    Public Property SecurityGroupNameTextBox_Label As Label
    Public Property SecurityGroupNameTextBox As NonMaskedTextBox
    Public Property PermissionTypeIDComboBox_Label As Label
    Public Property PermissionTypeIDComboBox As ComboBox
#End Region

End Class

End Namespace
