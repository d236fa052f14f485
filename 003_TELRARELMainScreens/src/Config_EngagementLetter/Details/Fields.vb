Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace Config_EngagementLetter.Details

''' <summary>
''' Builds every header and screen control for the engagement letter settings screen and exposes
''' them through IFields. Each control is tied to the Admin security group; the CC address is
''' shown only, since the Total Tax Options screen saves it.
''' </summary>
Public Class Fields
    Implements IFields


    ''' <summary>
    ''' A reference back to the owning screen configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Each control is built once. Controller attaches the Save handler to this MainSaveButton
    ''' instance, and View places these same instances, so replacing a property after Initialise
    ''' leaves the handler and layout on the old control.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Engagement Letter & Info"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainSaveButton -------------------------------------------------------------------------------------------------
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Every control gets the Admin group, the same group Configuration.Initialise checks
        ' before building the screen. ApplyInitialPermissions later applies it per control.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'IsEngagementLetterTermsEmailRequiredCheckBox --------------------------------------------------------
        IsEngagementLetterTermsEmailRequiredCheckBox = New CheckBox With {.Name = "IsEngagementLetterTermsEmailRequiredCheckBox", .Height = 23}
        ' The height of 23 plus the 6 bottom cell padding in View makes the 29-high checkbox row.
        ' BusinessLogic saves IsChecked through GetValueOrDefault, so an unset state saves as
        ' False.
        With IsEngagementLetterTermsEmailRequiredCheckBox.ControlPermissions
            .SecurityGroup = "Admin"
        End With
        'IsEngagementLetterTermsEmailRequiredCheckBox_Label --------------------------------------------------
        IsEngagementLetterTermsEmailRequiredCheckBox_Label = New Label With {.Caption = "Terms Email Required?:"}
        With IsEngagementLetterTermsEmailRequiredCheckBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'EngagementLetterCCEmailAddressTextBox ---------------------------------------------------------------
        EngagementLetterCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterCCEmailAddressTextBox", .Height = 23}
        With EngagementLetterCCEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            ' Refresh fills this box, but the Save call passes only the two text fields and the
            ' checkbox, so edits here would not be stored.
            .DesignPermissionType = PermissionType.[ReadOnly]
        End With
        'EngagementLetterCCEmailAddressTextBox_Label ---------------------------------------------------------
        EngagementLetterCCEmailAddressTextBox_Label = New Label With {.Caption = "CC Email Address:"}
        With EngagementLetterCCEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'EngagementLetterEmailIntroTextTextBox ---------------------------------------------------------------
        EngagementLetterEmailIntroTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterEmailIntroTextTextBox", .IsMultiLine = True, .Height = 120}
        ' The height of 120 plus 6 bottom padding gives View's intro row of 126. Changing one
        ' value means changing the other and the 410 section height.
        With EngagementLetterEmailIntroTextTextBox.ControlPermissions
            .SecurityGroup = "Admin"
        End With
        'EngagementLetterEmailIntroTextTextBox_Label ---------------------------------------------------------
        EngagementLetterEmailIntroTextTextBox_Label = New Label With {.Caption = "Email Intro Text:"}
        With EngagementLetterEmailIntroTextTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'EngagementLetterTermsInfoTextTextBox ----------------------------------------------------------------
        EngagementLetterTermsInfoTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterTermsInfoTextTextBox", .IsMultiLine = True, .Height = 200}
        ' The height of 200 plus 6 bottom padding gives View's terms row of 206. Keep the two
        ' values and the 410 section height in step.
        With EngagementLetterTermsInfoTextTextBox.ControlPermissions
            .SecurityGroup = "Admin"
        End With
        'EngagementLetterTermsInfoTextTextBox_Label ----------------------------------------------------------
        EngagementLetterTermsInfoTextTextBox_Label = New Label With {.Caption = "Terms Info Text:"}
        With EngagementLetterTermsInfoTextTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

    End Sub

#Region " Header "

    ''' <summary>
    ''' Only the title and subtitle are placed by View. The user info label is not assigned here.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' Controller attaches BusinessLogic.MainSaveButton_Click to this button.
    ''' </summary>
    Public Property MainSaveButton As Button

#Region " Screen "

    ''' <summary>
    ''' Each control has a matching _Label. View puts the label in a fixed 170-wide cell and the
    ''' control in the cell beside it.
    ''' </summary>
    Public Property EngagementLetterCCEmailAddressTextBox_Label As Label
    Public Property EngagementLetterCCEmailAddressTextBox As NonMaskedTextBox
    Public Property EngagementLetterEmailIntroTextTextBox_Label As Label
    Public Property EngagementLetterEmailIntroTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterTermsInfoTextTextBox_Label As Label
    Public Property EngagementLetterTermsInfoTextTextBox As NonMaskedTextBox
    Public Property IsEngagementLetterTermsEmailRequiredCheckBox_Label As Label
    Public Property IsEngagementLetterTermsEmailRequiredCheckBox As CheckBox
#End Region

End Class

End Namespace
