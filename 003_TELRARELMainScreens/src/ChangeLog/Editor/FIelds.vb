' Builds and holds the controls of a change-log editor screen, all created once in the constructor
' and then exposed as properties for the screen to lay out and fill. There are two header labels,
' a close button, and six text boxes, each paired with a caption label. Every text box and label
' gets the same security group. Only the text boxes also get the Edit design permission type. The
' three header labels are reached through the IFields interface, while the rest are public on the
' class itself.
Imports RalnoRo
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Common.Types.Data
Imports TELRAREL.Common.Types.Framework

Namespace ChangeLog.Editor
    Public Class Fields : Implements WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Every control property is Nothing until this runs. HeaderPanelUserInfoLabel is never
        ''' assigned here, so it stays Nothing unless a caller sets it.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration
            ' The title gets a fixed caption and 14-point white text. The subtitle below is
            ' 12-point yellow with no caption, so it shows nothing until something sets it.
            HeaderPanelTitleLabel = New Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "TDO Change Log"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Each text box follows the same steps: a Name equal to its property name, height 23,
            ' the security group, then the Edit design permission type. Its label gets only the
            ' security group and no design permission type.
            AddedTextTextBox = New NonMaskedTextBox With {.Name = "AddedTextTextBox", .Height = 23}
            AddedTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            AddedTextTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ' Nothing in this class attaches a label to its text box; the pairing shows only in
            ' the _Label suffix of the property name.
            AddedTextTextBox_Label = New Label() With {.Caption = "Change By:"}
            AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ChangeLogTypeNameTextBox = New NonMaskedTextBox With {.Name = "ChangeLogTypeNameTextBox", .Height = 23}
            ChangeLogTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ChangeLogTypeNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ChangeLogTypeNameTextBox_Label = New Label() With {.Caption = "Change Type:"}
            ChangeLogTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This is the only multi-line box, yet it starts at the same height of 23 as the
            ' single-line ones.
            ChangeTextTextBox = New NonMaskedTextBox With {.Name = "ChangeTextTextBox", .IsMultiLine = True, .Height = 23}
            ChangeTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ChangeTextTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ChangeTextTextBox_Label = New Label() With {.Caption = "Details:"}
            ChangeTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ItemNameTextBox = New NonMaskedTextBox With {.Name = "ItemNameTextBox", .Height = 23}
            ItemNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ItemNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ItemNameTextBox_Label = New Label() With {.Caption = "Item:"}
            ItemNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ItemTypeNameTextBox = New NonMaskedTextBox With {.Name = "ItemTypeNameTextBox", .Height = 23}
            ItemTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ItemTypeNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ItemTypeNameTextBox_Label = New Label() With {.Caption = "Item Type:"}
            ItemTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ParentItemNameTextBox = New NonMaskedTextBox With {.Name = "ParentItemNameTextBox", .Height = 23}
            ParentItemNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ParentItemNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
            ' The caption shown to the user reads "Submission:" even though the box holds the
            ' parent item name.
            ParentItemNameTextBox_Label = New Label() With {.Caption = "Submission:"}
            ParentItemNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub

#Region "Screen Controls"

        ''' <summary>
        ''' Only these three header labels implement IFields members; the button, IDs and field
        ''' controls are reachable only through this class.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Property HeaderPanelSubTitleLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        Property HeaderPanelUserInfoLabel As Label Implements WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Each new instance starts with this fixed screen ID unless a caller overwrites it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4177

        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Neither ID is set anywhere in this class; both stay Nothing until assigned from outside.
        ''' </summary>
        Public Property ChangeLogID As Integer? = Nothing
        Property TrafficLightID As Integer? = Nothing

        Public Property AddedTextTextBox As NonMaskedTextBox
        Public Property AddedTextTextBox_Label As Label
        Public Property ChangeLogTypeNameTextBox As NonMaskedTextBox
        Public Property ChangeLogTypeNameTextBox_Label As Label
        Public Property ChangeTextTextBox As NonMaskedTextBox
        Public Property ChangeTextTextBox_Label As Label
        Public Property ItemNameTextBox As NonMaskedTextBox
        Public Property ItemNameTextBox_Label As Label
        Public Property ItemTypeNameTextBox As NonMaskedTextBox
        Public Property ItemTypeNameTextBox_Label As Label
        Public Property ParentItemNameTextBox As NonMaskedTextBox
        Public Property ParentItemNameTextBox_Label As Label

#End Region

    End Class

End Namespace
