' Builds, in one constructor, the controls for an office details screen: header labels, a single
' "Main" tab with Save and Cancel buttons, and a labelled input for each office setting. Each
' input gets the "User Data Admin" security group plus a design permission type, and each label
' gets the same group, so callers receive controls with their permissions already set. The
' controls are exposed as public properties for other code to place and bind; nothing here lays
' them out or loads data. The tab strip is created last because it needs the finished tab, and it
' takes the configuration passed to the constructor.
Imports System.Drawing
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Screens.Office.Details
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Security.CustomAttributes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Namespace Office.Details
''' <summary>
''' Only the three header label properties carry Implements clauses, so code that sees just IFields
''' reaches those three and not the tab, buttons or inputs.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Read-only after construction and used only once, when the tab strip is given its key
    ''' handlers at the end of New.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' All three header labels are created in New, so they are never Nothing once construction
    ''' finishes.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable with a default that each new instance starts with; callers may overwrite it or set
    ''' it to Nothing, and the constructor does not read it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4798
    ''' <summary>
    ''' Stays Nothing until the last steps of New, after MainTab exists.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property MainTab As Tab
    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button


    ''' <summary>
    ''' IsEUST and OfficeID start as Nothing and are not assigned anywhere in this class, so Nothing
    ''' means "not yet set" rather than False or zero.
    ''' </summary>
    Public Property IsEUST As Boolean? = Nothing
    Public Property OfficeID As Integer? = Nothing
    ''' <summary>
    ''' Each input has a partner label whose property name is the input's name plus "_Label"; keep
    ''' new fields to that pairing.
    ''' </summary>
    Public Property CurrencyIDComboBox_Label As Controls.Labels.Label
    Public Property CurrencyIDComboBox As ComboBoxes.ComboBox
    Public Property EmailRemoteServerIDComboBox_Label As Controls.Labels.Label
    Public Property EmailRemoteServerIDComboBox As ComboBoxes.ComboBox
    Public Property EmailSignatureTextBox_Label As Controls.Labels.Label
    Public Property EmailSignatureTextBox As NonMaskedTextBox
    Public Property EngagementLetterAcceptanceTextTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterAcceptanceTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterAcceptanceURLTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterAcceptanceURLTextBox As NonMaskedTextBox
    Public Property EngagementLetterInformationTextTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterInformationTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterInformationURLTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterInformationURLTextBox As NonMaskedTextBox
    Public Property EngagementLetterTermsEmailTextTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterTermsEmailTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterTermsInfoTextTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterTermsInfoTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterTermsTextTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterTermsTextTextBox As NonMaskedTextBox
    Public Property EngagementLetterTermsURLTextBox_Label As Controls.Labels.Label
    Public Property EngagementLetterTermsURLTextBox As NonMaskedTextBox
    Public Property OfficeNameTextBox_Label As Controls.Labels.Label
    Public Property OfficeNameTextBox As NonMaskedTextBox
    Public Property PhoneNoTextBox_Label As Controls.Labels.Label
    Public Property PhoneNoTextBox As NonMaskedTextBox

    ''' <summary>
    ''' The order matters only at the end: MainTab must exist before the TabStrip is built, and the
    ''' TabStrip must exist before UseCustomKeyHandlers is called on it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Controls.Labels.Label() With {
           .Font = StyleHelper.GetFont(14, False, False),
           .ForeColor = Color.White,
           .Caption = "Office Details"
       }

        ' The subtitle gets no caption here, so it shows nothing until other code sets one.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }


        ' The caption is formatted once from the current user, giving "DisplayName - UserRole",
        ' and does not follow later changes to that user. AutoSize is off so the top-right
        ' alignment works within whatever width the layout assigns.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {
             .Caption = String.Format("{0} - {1}", WFSV.CurrentUser.DisplayName, WFSV.CurrentUser.UserRole),
             .AutoSize = False,
             .Font = StyleHelper.GetFont(8.25, False, False),
             .ForeColor = Color.White,
             .TextAlignment = ContentAlignment.TopRight
         }


        ' The name "Main" is the same string passed as the second argument to the TabStrip
        ' constructor below; change both together.
        MainTab = New Tab With {.Name = "Main", .Caption = "Office Details"}
        MainTab.ControlPermissions.SecurityGroup = "User Data Admin"
        ' DefaultTabStop is turned off for both buttons.
        MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
        MainCancelButton.DefaultTabStop = False
        ' Save is flagged IsDataAction and given the security group; Cancel gets neither, so the
        ' two buttons differ in how permissions and data actions treat them.
        MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
        MainSaveButton.DefaultTabStop = False
        MainSaveButton.ControlPermissions.SecurityGroup = "User Data Admin"
        ' Inputs follow one pattern: a Name matching the property, a Height of 23, the "User Data
        ' Admin" group and the Not_Enabled design permission type. Their labels get only the
        ' group.
        CurrencyIDComboBox = New ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .Height = 23}
        CurrencyIDComboBox.ControlPermissions.SecurityGroup = "User Data Admin"
        CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        CurrencyIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Currency:"}
        CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EmailRemoteServerIDComboBox = New ComboBoxes.ComboBox With {.Name = "EmailRemoteServerIDComboBox", .Height = 23}
        EmailRemoteServerIDComboBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EmailRemoteServerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EmailRemoteServerIDComboBox_Label = New Controls.Labels.Label With {.Caption = "From Email Address:"}
        EmailRemoteServerIDComboBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        ' Long free-text fields are multi-line with a MaxLength of 250000. Single-line fields use
        ' 100 for text, 255 for URLs and 20 for the phone number.
        EmailSignatureTextBox = New NonMaskedTextBox With {.Name = "EmailSignatureTextBox", .Height = 23, .MaxLength = 250000, .IsMultiLine = True}
        EmailSignatureTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EmailSignatureTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EmailSignatureTextBox_Label = New Controls.Labels.Label With {.Caption = "Email Signature:"}
        EmailSignatureTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        ' The Text and URL inputs for acceptance, information and terms come in matching pairs,
        ' 100 and 255 characters respectively.
        EngagementLetterAcceptanceTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterAcceptanceTextTextBox", .Height = 23, .MaxLength = 100}
        EngagementLetterAcceptanceTextTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterAcceptanceTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterAcceptanceTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Acceptance Text:"}
        EngagementLetterAcceptanceTextTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterAcceptanceURLTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterAcceptanceURLTextBox", .Height = 23, .MaxLength = 255}
        EngagementLetterAcceptanceURLTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterAcceptanceURLTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterAcceptanceURLTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Acceptance URL:"}
        EngagementLetterAcceptanceURLTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterInformationTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterInformationTextTextBox", .Height = 23, .MaxLength = 100}
        EngagementLetterInformationTextTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterInformationTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterInformationTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Information Text:"}
        EngagementLetterInformationTextTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterInformationURLTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterInformationURLTextBox", .Height = 23, .MaxLength = 255}
        EngagementLetterInformationURLTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterInformationURLTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterInformationURLTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Information URL:"}
        EngagementLetterInformationURLTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        ' Like the email signature, both Terms of Business text fields are multi-line with the
        ' 250000 limit.
        EngagementLetterTermsEmailTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterTermsEmailTextTextBox", .Height = 23, .MaxLength = 250000, .IsMultiLine = True}
        EngagementLetterTermsEmailTextTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsEmailTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        ' vbNewLine breaks the caption into two lines, "Terms of Business" above "Email Text:", so
        ' the label needs room for two lines.
        EngagementLetterTermsEmailTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Terms of Business" & vbNewLine & "Email Text:"}
        EngagementLetterTermsEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsInfoTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterTermsInfoTextTextBox", .Height = 23, .MaxLength = 250000, .IsMultiLine = True}
        EngagementLetterTermsInfoTextTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsInfoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        ' The label reads "Email Attachment" while the property is named for terms info text; the
        ' caption, not the name, is what users see.
        EngagementLetterTermsInfoTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Terms of Business" & vbNewLine & "Email Attachment:"}
        EngagementLetterTermsInfoTextTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsTextTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterTermsTextTextBox", .Height = 23, .MaxLength = 100}
        EngagementLetterTermsTextTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterTermsTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Terms Text:"}
        EngagementLetterTermsTextTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsURLTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterTermsURLTextBox", .Height = 23, .MaxLength = 255}
        EngagementLetterTermsURLTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        EngagementLetterTermsURLTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        EngagementLetterTermsURLTextBox_Label = New Controls.Labels.Label With {.Caption = "Engagement Letter Terms URL:"}
        EngagementLetterTermsURLTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        ' Set up differently from every other input here: no MaxLength is set, and its design
        ' permission type is Admin_Only instead of Not_Enabled.
        OfficeNameTextBox = New NonMaskedTextBox With {.Name = "OfficeNameTextBox", .Height = 23}
        OfficeNameTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        OfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Admin_Only
        OfficeNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Office:"}
        OfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"
        ' A MaxLength of 20 caps the entry at 20 characters; NonMaskedTextBox applies no input
        ' mask to its format.
        PhoneNoTextBox = New NonMaskedTextBox With {.Name = "PhoneNoTextBox", .Height = 23, .MaxLength = 20}
        PhoneNoTextBox.ControlPermissions.SecurityGroup = "User Data Admin"
        PhoneNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Not_Enabled
        PhoneNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Phone No:"}
        PhoneNoTextBox_Label.ControlPermissions.SecurityGroup = "User Data Admin"

        ' The strip holds just the one tab, and "Main" matches MainTab.Name. Adding a tab means
        ' creating it above and adding it to this list.
        Tabs = New TabStrip(New List(Of Tab) From {MainTab}, "Main")
        ' Must follow the TabStrip's creation, since it is called on Tabs and passes the
        ' configuration stored in _cfg.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace
