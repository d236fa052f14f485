Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace Login_TwoFactorValidate.Editor
    ''' <summary>
    ''' Holds the controls of the dialog that takes the two-factor access code.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        'Page Header fields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Controller wires this button's Click and the code box's Enter key to the same save
        ''' handler.
        ''' </summary>
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' Controller wires this button to the cancel handler.
        ''' </summary>
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' The signed-in user, set once the Security web service accepts the code.
        ''' </summary>
        Public Property DBUserID As Integer? = Nothing

        ''' <summary>
        ''' DataBinder.RefreshControls sets the caption. It names the authenticator app when
        ''' TwoFactorTypeID is 2 and the masked email address in every other case.
        ''' </summary>
        Public Property InformationLabel As Label
        Public Property AccessCodeTextBox_Label As Label
        ''' <summary>
        ''' Main_PreSave and Main_Save read this value, and it is cleared to Nothing when the web
        ''' service refuses the code.
        ''' </summary>
        Public Property AccessCodeTextBox As NonMaskedTextBox
        Public Property IsTrustDeviceCheckBox_Label As Label
        ''' <summary>
        ''' Its IsChecked value is passed to VerifyLogin, and an unset state is sent as False.
        ''' </summary>
        Public Property IsTrustDeviceCheckBox As CheckBox

        ''' <summary>
        ''' Only builds the controls. Controller attaches their events afterwards, once
        ''' Configuration has created both Fields and BusinessLogic.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Instantiation of Page Header fields
            HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14.0F, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Access Code"
                    }

            ' Only the font and colour are set here; this constructor gives it no caption.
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

            ' The ampersand makes V the mnemonic key, as C is for Close. Both buttons are 29 high,
            ' which fits the 30 left in View's 40-high footer row after its 10 top padding.
            MainSaveButton = New Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Verify",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Says where the code comes from.
            InformationLabel = New Label

            ' Six digits; spaces typed between them are removed before the check.
            AccessCodeTextBox = New NonMaskedTextBox With {
                                            .Name = "AccessCodeTextBox",
                                            .MaxLength = 10,
                                            .Height = 23
                                        }
            ' The code box and the trust checkbox below are both given an Editable design
            ' permission.
            AccessCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ' View.GetMainPanel places this label in a 120-wide cell to the left of the box.
            AccessCodeTextBox_Label = New Label With {
                                            .Caption = "Access Code:"
                                        }

            ' A trusted device is not asked for a code again.
            IsTrustDeviceCheckBox = New CheckBox With {
                                            .Name = "IsTrustDeviceCheckBox",
                                            .Height = 23
                                        }
            IsTrustDeviceCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ' This label also sits in a 120-wide cell, with the checkbox beside it in a 30-wide
            ' cell.
            IsTrustDeviceCheckBox_Label = New Label With {
                                            .Caption = "Trust this Device:"
                                        }

        End Sub

    End Class

End Namespace
