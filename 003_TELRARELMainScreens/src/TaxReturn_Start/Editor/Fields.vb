' Builds the controls and holds the state values for a tax-return start screen. On it a user picks
' a client, tax year and country, answers consent, copy-from and proforma questions, and gives
' social security number and birth date checks. The constructor creates each input with its
' caption label and assigns every one of them, plus the Save and ">>" buttons, to the same
' security group. Each input except the client selector is given a VisibleOnly design permission.
' Only the three header labels are exposed through IFields. The nullable state properties start as
' Nothing, so an unset value differs from False or zero.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.CodeLibrary
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_Start.Editor
''' <summary>
''' Only HeaderPanelTitleLabel, HeaderPanelSubTitleLabel and HeaderPanelUserInfoLabel carry
''' Implements clauses, so code holding an IFields reference sees just those three labels;
''' everything else needs the concrete Fields type.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor argument and read-only afterwards, so the instance keeps the
    ''' same Configuration for its whole lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Overloads Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Overloads Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing after construction unless a
    ''' caller sets it.
    ''' </summary>
    Public Overloads Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable with a fixed default, so a caller can read the preset screen id or clear it to
    ''' Nothing.
    ''' </summary>
    Public Overloads Property AppScreenID As Integer? = 4818
    Public Overloads Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Overloads Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These describe the tax return being worked on; each starts as Nothing, and Boolean? gives
    ''' three states, so Nothing means "not yet known" rather than False.
    ''' </summary>
    Public Overloads Property PrevTaxReturnID As Integer? = Nothing
    Public Overloads Property TaxReturnID As Integer? = Nothing
    Public Overloads Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Overloads Property VersionNo As Integer? = Nothing
    Public Overloads Property HasCopyableTaxReturn As Boolean? = Nothing
    Public Overloads Property HasProforma As Boolean? = Nothing

    ''' <summary>
    ''' Answer flags kept apart from the combo boxes that display the questions; like the properties
    ''' above, they are Nothing until assigned.
    ''' </summary>
    Public Overloads Property IsCopyFromRequired As Boolean? = Nothing
    Public Overloads Property CopyFrom_IsYes As Boolean? = Nothing
    Public Overloads Property Proforma_IsYes As Boolean? = Nothing

    Public Overloads Property ClientIDSelector_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property ClientIDSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Overloads Property ClientIDSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' ClientID is held separately from the ClientIDSelector text box and has no initializer, so it
    ''' is Nothing until assigned.
    ''' </summary>
    Public Overloads Property ClientID As Integer?
    Public Overloads Property CompositeValidateSocialSecurityNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property CompositeValidateSocialSecurityNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Overloads Property ConsentYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property ConsentYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Overloads Property CopyFromYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property CopyFromYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Overloads Property CountryIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property CountryIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Overloads Property ProformaYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property ProformaYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Overloads Property ValidateBirthDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property ValidateBirthDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Overloads Property FromTaxReturnIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property FromTaxReturnIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Overloads Property TaxYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property TaxYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        ' The title has a fixed caption in white 14-point type; the subtitle is yellow 12-point
        ' with no caption, so its text must be supplied later.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Tax Year & Country"}
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' Both main buttons are 29 high, taller than the 23-high inputs, and have DefaultTabStop
        ' turned off. Only Save is flagged IsDataAction, and only Cancel is given a Name.
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        With Me.MainSaveButton
            ' Only the security group is set on the Save button; no DesignPermissionType is
            ' assigned, so it keeps the control's own default, unlike the inputs below.
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' The ">>" button beside the client box is also a data action and shares the same security
        ' group as Save.
        Me.ClientIDSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
        With Me.ClientIDSelector_Button
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' The client selector is required and is the one input given EnabledVisible, while every
        ' other input here gets VisibleOnly; change this pair together with the "*" on its label.
        Me.ClientIDSelector = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector", .Height = 23}
        With Me.ClientIDSelector
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledVisible
        End With

        Me.ClientIDSelector_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Client: *"}
        With Me.ClientIDSelector_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' MaxLength 11 caps how many characters can be typed; the box is not marked required, so
        ' an empty value is allowed at this level.
        Me.CompositeValidateSocialSecurityNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CompositeValidateSocialSecurityNoTextBox", .MaxLength = 11, .Height = 23}
        With Me.CompositeValidateSocialSecurityNoTextBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.CompositeValidateSocialSecurityNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Validate Social Security No:"}
        With Me.CompositeValidateSocialSecurityNoTextBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' The consent, copy-from and proforma combo boxes are created empty and not required;
        ' nothing here fills their item lists.
        Me.ConsentYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ConsentYNAnswerIDComboBox", .Height = 23}
        With Me.ConsentYNAnswerIDComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.ConsentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Consent Given?:"}
        With Me.ConsentYNAnswerIDComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        Me.CopyFromYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CopyFromYNAnswerIDComboBox", .Height = 23}
        With Me.CopyFromYNAnswerIDComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.CopyFromYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Copy From Another Tax Year?:"}
        With Me.CopyFromYNAnswerIDComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' Country is required, and its label carries "*". The three "*" captions match exactly the
        ' three IsRequired inputs: client, country and tax year. Keep caption and flag in step
        ' when either changes.
        Me.CountryIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
        With Me.CountryIDComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.CountryIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Country: *"}
        With Me.CountryIDComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        Me.ProformaYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProformaYNAnswerIDComboBox", .Height = 23}
        With Me.ProformaYNAnswerIDComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.ProformaYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Use Proforma Data?:"}
        With Me.ProformaYNAnswerIDComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' CDate parses with the current culture, but "01/01/1900" and "01/01/2050" read the same
        ' as day/month or month/day, so the range is 1 January 1900 to 1 January 2050 in any
        ' culture. The display format shows, for example, 5 March 1980 as "05 Mar 1980".
        Me.ValidateBirthDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ValidateBirthDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        With Me.ValidateBirthDateDatePicker
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.ValidateBirthDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Validate Date of Birth:"}
        With Me.ValidateBirthDateDatePicker_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' This combo box is labelled "Which Tax Year?" but is named for a tax return id, which is
        ' different from the TaxYearComboBox below. It is not required.
        Me.FromTaxReturnIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FromTaxReturnIDComboBox", .Height = 23}
        With Me.FromTaxReturnIDComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        Me.FromTaxReturnIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Which Tax Year?:"}
        With Me.FromTaxReturnIDComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' Tax year is the third required input, matching the "*" on its label.
        Me.TaxYearComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxYearComboBox", .IsRequired = True, .Height = 23}
        With Me.TaxYearComboBox
            .ControlPermissions.SecurityGroup = "TDO Submissions"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleOnly
        End With

        ' This is the last label created, and like every caption label here it only gets the
        ' security group, with no design permission type.
        Me.TaxYearComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Year: *"}
        With Me.TaxYearComboBox_Label
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

    End Sub

End Class
End Namespace
