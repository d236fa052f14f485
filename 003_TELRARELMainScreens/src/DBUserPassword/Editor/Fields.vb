Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace DBUserPassword.Editor
    ''' <summary>
    ''' Holds the controls of the Change Password dialog. Every user may change their own password,
    ''' so no control names a security group.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        'Page Header fields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Placed in the footer of the layout, Cancel first and Save after it, each in a 100-wide
        ''' cell.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Nothing until assigned, and this constructor does not set it; SpawnParameters carries a
        ''' matching nullable DBUserID.
        ''' </summary>
        Public Property DBUserID As Integer? = Nothing

        Public Property OldPasswordTextBox_Label As Label
        ''' <summary>
        ''' Created in the constructor with IsPassword True and a 255-character limit, like the new
        ''' and confirm boxes.
        ''' </summary>
        Public Property OldPasswordTextBox As NonMaskedTextBox
        Public Property NewPasswordTextBox_Label As Label
        Public Property NewPasswordTextBox As NonMaskedTextBox
        Public Property ConfirmPasswordTextBox_Label As Label
        Public Property ConfirmPasswordTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Builds every control once, so these instances are the ones View places. View reads them
        ''' through the configuration's Fields, so this object must exist before CreateScreen runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Instantiation of Page Header fields
            HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14.0F, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Change Password"
                    }

            ' Gets a font and a yellow colour here, but no Caption.
            HeaderPanelSubTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(12.0F, False, False),
                    .ForeColor = Color.Yellow
                    }

            'Instantiation of Header Permission Fields
            MainCancelButton = New Button With
                {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Unlike Cancel, it has no Name and is marked IsDataAction. Its height of 29 plus the
            ' 10 top padding that View gives its cell is 39, which fits inside the 40-high footer
            ' row.
            MainSaveButton = New Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Height 23 matches View's rows: a 29-high row less the cell's 6 bottom padding leaves
            ' 23.
            OldPasswordTextBox = New NonMaskedTextBox With {
                                            .Name = "OldPasswordTextBox",
                                            .MaxLength = 255,
                                            .IsPassword = True,
                                            .Height = 23
                                        }
            ' This is its own statement because a Visual Basic object initializer can assign only
            ' direct members, not ControlPermissions.DesignPermissionType. Each password box gets
            ' Editable as its design setting, and no security group is consulted.
            OldPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ' Label captions sit in View's 140-wide first cell, to the left of each box.
            OldPasswordTextBox_Label = New Label With {
                                            .Caption = "Current Password:"
                                        }

            NewPasswordTextBox = New NonMaskedTextBox With {
                                            .Name = "NewPasswordTextBox",
                                            .MaxLength = 255,
                                            .IsPassword = True,
                                            .Height = 23
                                        }
            NewPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            NewPasswordTextBox_Label = New Label With {
                                            .Caption = "New Password:"
                                        }

            ' Typed twice, so a slip in the masked box is caught before it is sent.
            ConfirmPasswordTextBox = New NonMaskedTextBox With {
                                            .Name = "ConfirmPasswordTextBox",
                                            .MaxLength = 255,
                                            .IsPassword = True,
                                            .Height = 23
                                        }
            ConfirmPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ConfirmPasswordTextBox_Label = New Label With {
                                            .Caption = "Confirm Password:"
                                        }

        End Sub

    End Class

End Namespace
