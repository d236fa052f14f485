' Builds and holds every control of the IRS consent editor together with the record keys the other
' editor classes read and write. The constructor creates the header labels, the save and close
' buttons, and a date box, two name boxes and a yes/no combo box, each paired with a caption
' label. DataBinder fills these controls and reads them back on save, and Controller attaches
' their events.
#Region "Usings"
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.ComboBoxes


#End Region

Namespace TaxReturn_IRSConsent1.Editor

#Region "Fields"
    Public Class Fields
        Implements IFields

#Region "Constructor"

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Every data control and its label is placed in the TDO Submissions security group; the
        ''' date box gets ReadOnly design permission while the name boxes and combo box get Edit, so
        ''' the date can be shown but not changed, matching Main_Save sending no date.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
#Disable Warning BC42363 ' Nothing to set - this is just returning its default value
#Disable Warning BC42354 ' No await - done on purpose
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "IRS Consent 1"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Named CancelButton; Controller wires its Click to BusinessLogic.CancelButton_Click.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Marked as a data action and, like the data controls, placed in the TDO Submissions
            ' security group.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Shows the day, short month name and four-digit year; typed as Date? so a cleared box
            ' holds Nothing.
            IRSConsent1DateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "IRSConsent1DateTimeTextBox", .Height = 23, .FormatString = "dd MMM yyyy"}
            IRSConsent1DateTimeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IRSConsent1DateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
            IRSConsent1DateTimeTextBox_Label = New Label With {.Caption = "Date:"}
            IRSConsent1DateTimeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Both name boxes accept at most 50 characters.
            IRSConsent1FirstNameTextBox = New NonMaskedTextBox With {.Name = "IRSConsent1FirstNameTextBox", .Height = 23, .MaxLength = 50}
            IRSConsent1FirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IRSConsent1FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IRSConsent1FirstNameTextBox_Label = New Label With {.Caption = "First Name:"}
            IRSConsent1FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            IRSConsent1LastNameTextBox = New NonMaskedTextBox With {.Name = "IRSConsent1LastNameTextBox", .Height = 23, .MaxLength = 50}
            IRSConsent1LastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IRSConsent1LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IRSConsent1LastNameTextBox_Label = New Label With {.Caption = "Last Name:"}
            IRSConsent1LastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' No items are set here; RefreshControls loads the yes/no answers each time it runs.
            IRSConsent1YNAnswerIDComboBox = New ComboBox With {.Name = "IRSConsent1YNAnswerIDComboBox", .Height = 23}
            IRSConsent1YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IRSConsent1YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IRSConsent1YNAnswerIDComboBox_Label = New Label With {.Caption = "Consent?:"}
            IRSConsent1YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#Enable Warning BC42354 ' No await - done on purpose
#Enable Warning BC42363 ' Nothing to set - this is just returning its default value
#Enable Warning BC42106 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        End Sub

#End Region

#Region "Properties"
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 5356

        Public Property MainSaveButton As Button

        Public Property MainCancelButton As Button

        ''' <summary>
        ''' ClientID, TaxReturnStatusID_IsFinal and VersionNo start as Nothing and are read from the
        ''' cache by RefreshControls only while TaxReturnID is set.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ''' <summary>
        ''' Nothing means no record is loaded; after a successful save it holds the ID returned by
        ''' the data layer, and RefreshControls uses it to decide whether to read the cache.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing

        ''' <summary>
        ''' The first RefreshControls sets this to False, and a loaded record replaces it with the
        ''' cached value.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property VersionNo As Integer? = Nothing


        Public Property IRSConsent1DateTimeTextBox_Label As Label

        Public Property IRSConsent1DateTimeTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property IRSConsent1FirstNameTextBox_Label As Label

        Public Property IRSConsent1FirstNameTextBox As NonMaskedTextBox

        Public Property IRSConsent1LastNameTextBox_Label As Label

        Public Property IRSConsent1LastNameTextBox As NonMaskedTextBox

        Public Property IRSConsent1YNAnswerIDComboBox_Label As Label

        Public Property IRSConsent1YNAnswerIDComboBox As ComboBox

#End Region

    End Class
#End Region
End Namespace
