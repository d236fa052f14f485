Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace Login_TwoFactor.Editor
    ''' <summary>
    ''' Holds the controls of the dialog that asks how the two-factor access code is to come.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        'Page Header fields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' The way chosen, read by the sign-in once the dialog closes with OK: 1 an emailed access
        ''' code, 2 the authenticator app.
        ''' </summary>
        Public Property TwoFactorTypeID As Integer? = Nothing
        Public Property DBUserID As Integer? = Nothing

        Public Property TwoFactorTypeIDComboBox_Label As Label
        Public Property TwoFactorTypeIDComboBox As ComboBox
        Public Property InformationLabel As Label

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Instantiation of Page Header fields
            HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14.0F, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Two Factor Authentication"
                    }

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

            MainSaveButton = New Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Next",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            TwoFactorTypeIDComboBox = New ComboBox With {
                                            .Name = "TwoFactorTypeIDComboBox",
                                            .Height = 23
                                        }
            TwoFactorTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            TwoFactorTypeIDComboBox_Label = New Label With {
                                            .Caption = "Access Code by:"
                                        }

            ' Says what happens next for the way chosen.
            InformationLabel = New Label

        End Sub

    End Class

End Namespace
