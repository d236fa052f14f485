' Declares the controls and state values of the Non-US Company editor screen and builds them in
' the constructor. Properties fall into two groups by their Layout attribute: state values and
' command buttons marked None, and input controls marked LabelOnTopAnchorLeftRight. Each input
' control is paired with a caption label named the same plus "_Label". The constructor creates
' every control property except HeaderPanelUserInfoLabel, which this class leaves unassigned. Each
' input control and its label, plus the Save and Delete buttons, carry the same security group
' string, so permission checks apply to them together.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Configs
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Config
Imports TELRAREL.Common.Constants


Namespace TaxCompany.Editor
  ''' <summary>
  ''' Only the three header label properties are bound to IFields members; everything else is
  ''' reachable only through this class type.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration handed to the constructor; being ReadOnly, it can only be set there, so an
    ''' instance keeps the one it was created with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Screen identifier preset to a fixed value, unlike the other Integer? IDs below, which start
    ''' as Nothing until a caller fills them in.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property AppScreenID As Integer? = 4959

    ''' <summary>
    ''' Command buttons carry layout type None, the same as the non-visual state values, rather than
    ''' the labelled-field layout used by the inputs.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property MainSaveButton As Buttons.Button
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property MainCancelButton As Buttons.Button
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property MainDeleteButton As Buttons.Button

    ''' <summary>
    ''' Context IDs and the company name start as Nothing; with nullable types, Nothing stays
    ''' distinct from zero or an empty string, so "not supplied" can be told apart from a real
    ''' value.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property ClientID As Integer? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property TaxCompanyFullName As String = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property TaxCompanyID As Integer? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property TaxReturnID As Integer? = Nothing

    ''' <summary>
    ''' Tri-state flags: Nothing means no value recorded, as opposed to an explicit True or False.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property CompleteBeforeApril15_IsNo As Boolean? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property ContinueToFile_IsNo As Boolean? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property Form5471FiledType_IsYes As Boolean? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property HasTaxCompanySocialSecurityAgreement As Boolean? = Nothing
    <Attributes.Layout(Attributes.LayoutTypeEnum.None)> Public Property Ownership100Percent_IsYes As Boolean? = Nothing


#Region "Fields"

    ''' <summary>
    ''' Each input control is declared next to a caption label of the same name plus "_Label". When
    ''' adding a field, keep that pairing and the shared LabelOnTopAnchorLeftRight layout, and
    ''' create both objects in the constructor.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompanyNameTextBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompanyNameTextBox As TextBoxes.NonMaskedTextBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompanyQuestionnaireYNAnswerIDComboBox_Label As Labels.Label
    ''' <summary>
    ''' This class sets no items or data source for any of the combo boxes; only size, name,
    ''' permissions and required state are set here.
    ''' </summary>
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompanyQuestionnaireYNAnswerIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompleteBeforeApril15YNAnswerIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CompleteBeforeApril15YNAnswerIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property ContinueToFileYNAnswerIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property ContinueToFileYNAnswerIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CountryIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property CountryIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property ExtensionYNAnswerIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property ExtensionYNAnswerIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property Form5471FiledTypeIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property Form5471FiledTypeIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property Ownership100PercentYNAnswerIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property Ownership100PercentYNAnswerIDComboBox As ComboBoxes.ComboBox

    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property TreatAsFDEYNAnswerIDComboBox_Label As Labels.Label
    <Attributes.Layout(Attributes.LayoutTypeEnum.LabelOnTopAnchorLeftRight)> Public Property TreatAsFDEYNAnswerIDComboBox As ComboBoxes.ComboBox

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Builds every control in the same pattern: create it with a With initializer, then set
    ''' ControlPermissions on the new instance. The permission lines must follow the assignment
    ''' because they reach through the property; run earlier, they would dereference Nothing.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title gets fixed caption text; the subtitle below is created without a caption, so it
      ' shows nothing until one is assigned.
      HeaderPanelTitleLabel = New Controls.Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "Non-US Company"
      }

      HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }

      ' Close has a Name but no IsDataAction flag and no security group, unlike Save and Delete.
      ' The & in "&Close" marks C as the keyboard access key. All three buttons share Height 29
      ' and DefaultTabStop False.
      Me.MainCancelButton = New Controls.Buttons.Button() With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Save and Delete are flagged IsDataAction and placed in the "TDO Submissions" security
      ' group, the same group given to every field, so commands and inputs depend on one group.
      Me.MainSaveButton = New Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      Me.MainDeleteButton = New Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Delete",
        .Height = 29,
        .DefaultTabStop = False
      }
      Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Company name is one of two required fields, along with CountryIDComboBox, and both
      ' captions end in " *". Keep the asterisk and IsRequired in step when changing which fields
      ' are required. MaxLength 100 caps the text that can be typed.
      Me.CompanyNameTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {
        .Name = "CompanyNameTextBox",
        .IsRequired = True,
        .MaxLength = 100,
        .Height = 23
      }
      Me.CompanyNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Input controls get DesignPermissionType DesignModeAll in addition to the security group,
      ' while labels get only the security group.
      Me.CompanyNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      ' The label is created after its control and has only a caption, with no Name, unlike the
      ' input controls.
      Me.CompanyNameTextBox_Label = New Labels.Label() With {
        .Caption = "Company Name: *"
      }
      Me.CompanyNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Each Name string matches its property name exactly. It is a plain literal the compiler
      ' does not check, so update it by hand if the property is renamed.
      Me.CompanyQuestionnaireYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "CompanyQuestionnaireYNAnswerIDComboBox",
        .Height = 23
      }
      Me.CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.CompanyQuestionnaireYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.CompanyQuestionnaireYNAnswerIDComboBox_Label = New Labels.Label() With {
        .Caption = "Company Questionnaire Completed?:"
      }
      Me.CompanyQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Me.CompleteBeforeApril15YNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "CompleteBeforeApril15YNAnswerIDComboBox",
        .Height = 23
      }
      Me.CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.CompleteBeforeApril15YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.CompleteBeforeApril15YNAnswerIDComboBox_Label = New Labels.Label() With {
        .Caption = "Complete Before April 15th?:"
      }
      Me.CompleteBeforeApril15YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Me.ContinueToFileYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "ContinueToFileYNAnswerIDComboBox",
        .Height = 23
      }
      Me.ContinueToFileYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.ContinueToFileYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.ContinueToFileYNAnswerIDComboBox_Label = New Labels.Label() With {
        .Caption = "Continue to File?:"
      }
      Me.ContinueToFileYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Country is the second required field, and its caption carries the same " *" marker as
      ' Company Name.
      Me.CountryIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "CountryIDComboBox",
        .IsRequired = True,
        .Height = 23
      }
      Me.CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.CountryIDComboBox_Label = New Labels.Label() With {
        .Caption = "Country: *"
      }
      Me.CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Me.ExtensionYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "ExtensionYNAnswerIDComboBox",
        .Height = 23
      }
      Me.ExtensionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.ExtensionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.ExtensionYNAnswerIDComboBox_Label = New Labels.Label() With {
        .Caption = "Extension in Place?:"
      }
      Me.ExtensionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' This combo's name uses FiledTypeID instead of YNAnswerID, yet it gets the same height,
      ' security group and design permission type as the other combo boxes.
      Me.Form5471FiledTypeIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "Form5471FiledTypeIDComboBox",
        .Height = 23
      }
      Me.Form5471FiledTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.Form5471FiledTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.Form5471FiledTypeIDComboBox_Label = New Labels.Label() With {
        .Caption = "Previously Filed Form 5471?:"
      }
      Me.Form5471FiledTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Me.Ownership100PercentYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
        .Name = "Ownership100PercentYNAnswerIDComboBox",
        .Height = 23
      }
      Me.Ownership100PercentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.Ownership100PercentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.Ownership100PercentYNAnswerIDComboBox_Label = New Labels.Label() With {
        .Caption = "Ownership 100%?:"
      }
      Me.Ownership100PercentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Last field pair. Its initializer is indented differently, but it builds the control and
      ' label in the same way as the others.
      Me.TreatAsFDEYNAnswerIDComboBox = New Controls.ComboBoxes.ComboBox() With {
          .Name = "TreatAsFDEYNAnswerIDComboBox",
          .Height = 23
      }
      Me.TreatAsFDEYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.TreatAsFDEYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignModeAll
      Me.TreatAsFDEYNAnswerIDComboBox_Label = New Labels.Label() With
          {
              .Caption = "Treat as FDE?:"
          }
      ' The label gets only the security group, matching every other field label.
      Me.TreatAsFDEYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

#End Region


  End Class

End Namespace
