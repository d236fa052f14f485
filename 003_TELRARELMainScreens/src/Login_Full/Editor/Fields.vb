Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace Login_Full.Editor
    ''' <summary>
    ''' Holds the controls of the login dialog that also names the database. Nobody is signed in
    ''' yet, so no control names a security group.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        'Page Header fields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never sets this label, so it stays Nothing.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Alt+L and Alt+C in BusinessLogic.KeyDown press these buttons, matching the &amp;
        ''' mnemonics in the Log In and Close captions.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property ServerTextBox_Label As Label
        ''' <summary>
        ''' Main_Save trims the server and database values and passes them, together with the
        ''' database login from My.Settings, to Main.SignIn.OpenDataLayer.
        ''' </summary>
        Public Property ServerTextBox As NonMaskedTextBox
        Public Property DatabaseTextBox_Label As Label
        Public Property DatabaseTextBox As NonMaskedTextBox
        Public Property UserNameTextBox_Label As Label
        ''' <summary>
        ''' This box is filled from SpawnParameters.UserName. When it is not empty,
        ''' SelectInitialControl focuses the password box instead.
        ''' </summary>
        Public Property UserNameTextBox As NonMaskedTextBox
        Public Property PasswordTextBox_Label As Label
        ''' <summary>
        ''' RefreshControls sets the password to Nothing on the first refresh, and Main_Save does
        ''' the same after a refused sign-in. Main_PreSave tests it with IsNullOrEmpty, so a
        ''' password of only spaces counts as entered.
        ''' </summary>
        Public Property PasswordTextBox As NonMaskedTextBox

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Instantiation of Page Header fields
            HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14.0F, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Log In"
                    }

            ' Configuration.Refresh fills in the caption from DataBinder.GetScreenSubTitle.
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

            ' Log In is the dialog's accept button, so Enter in either box signs in.
            MainSaveButton = New Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Log In",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Typing in any of the four boxes marks the DataBinder dirty through the TextChanged
            ' handlers that Controller attaches, and pressing Enter in a box calls
            ' MainSaveButton_Click.
            ServerTextBox = New NonMaskedTextBox With {
                                            .Name = "ServerTextBox",
                                            .MaxLength = 255,
                                            .Height = 23
                                        }
            ' Configuration.ApplyInitialPermissions applies this Editable type, together with that
            ' of the other boxes and labels.
            ServerTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ServerTextBox_Label = New Label With {
                                            .Caption = "Server:"
                                        }

            ' Main_PreSave rejects an empty or whitespace-only database, as it does for the server
            ' and user name.
            DatabaseTextBox = New NonMaskedTextBox With {
                                            .Name = "DatabaseTextBox",
                                            .MaxLength = 255,
                                            .Height = 23
                                        }
            DatabaseTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            DatabaseTextBox_Label = New Label With {
                                            .Caption = "Database:"
                                        }

            ' The value is trimmed before Main.SignIn.Verify, so leading or trailing spaces do not
            ' change the user name that is checked.
            UserNameTextBox = New NonMaskedTextBox With {
                                            .Name = "UserNameTextBox",
                                            .MaxLength = 255,
                                            .Height = 23
                                        }
            UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            UserNameTextBox_Label = New Label With {
                                            .Caption = "User Name:"
                                        }

            ' Shown masked, with the framework's reveal toggle.
            PasswordTextBox = New NonMaskedTextBox With {
                                            .Name = "PasswordTextBox",
                                            .MaxLength = 255,
                                            .IsPassword = True,
                                            .Height = 23
                                        }
            ' The password box uses the same Editable design type as the other three boxes.
            PasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            PasswordTextBox_Label = New Label With {
                                            .Caption = "Password:"
                                        }

        End Sub

    End Class

End Namespace
