' Creates and holds the screen's controls together with the record values that DataBinder reads
' and writes. The constructor builds the header labels, the save and close buttons, and the
' consent combo box with its label. It gives the save button, the combo box and its label one
' security group name, and marks the combo box alone as required. ClientID, TaxReturnID,
' TaxReturnStatusID_IsFinal and VersionNo have no control of their own; DataBinder fills them from
' the loaded record.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports WFI = RalnoRo.WinForms.Interfaces
Imports WFS = RalnoRo.WinForms.Security

Namespace TaxReturn_TermsConsent.Editor
''' <summary>
''' Control declarations for TaxReturn_TermsConsent.Editor.
''' </summary>
Public Class Fields
    Implements WFI.IFields

    ''' <summary>
    ''' declares the configuration for the screen.Integer
    ''' </summary>
    ''' <remarks>Instance of this class should be thread specific to the screen.</remarks>
    Private ReadOnly _cfg As Configuration


    Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements WFI.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements WFI.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements WFI.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' ID of AppScreen for screen.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5355

    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button

    ''' <summary>
    ''' Nothing until RefreshControls loads a record. TaxReturnID also takes the value returned by a
    ''' successful Main_Save.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Starts as Nothing; RefreshControls sets it to False on first load, then overwrites it from
    ''' the record whenever an ID exists.
    ''' </summary>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing
    Public Property TermsConsentYNAnswerIDComboBox_Label As Controls.Labels.Label
    Public Property TermsConsentYNAnswerIDComboBox As Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Takes the screen configuration first, then creates every control here, so the properties are
    ''' set before DataBinder uses them.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        '-Following line must be placed first'---------------------------------------------
        _cfg = configuration
        '----------------------------------------------------------------------------------

        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Terms of Business & Privacy"}
        ' The subtitle is created without a caption, unlike the title.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        '-Fixed control implementations'---------------------------------------------------
        MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The save button shares the security group name given to the combo box and its label
        ' below.
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        '----------------------------------------------------------------------------------

        TermsConsentYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "TermsConsentYNAnswerIDComboBox", .Height = 23}
        TermsConsentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' REQUIRED applies only to the combo box, not to its label or to the buttons.
        TermsConsentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = WFS.PermissionType.REQUIRED

        TermsConsentYNAnswerIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Consent?:"}
        TermsConsentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class

End Namespace
