Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI

Namespace Project.Details

  ''' <summary>
  ''' Builds every control, tab and grid of the project details screen (as DBUser.Details does): the
  ''' main tab shows the project read-only (it is edited in Project.Editor), each other tab holds one
  ''' grid. Grid column names are the silos' field names; button names are the keys in Constants.
  ''' </summary>
  Partial Public Class Fields

    ''' <summary>
    ''' Creates, in one pass, every header label, tab, button, field control and grid of the project
    ''' details screen, then gathers the tabs into one strip. Plain controls come first. For each
    ''' grid, every column is assigned into its column holder before the Grids.Grid call that
    ''' receives that holder as a Type. The TabStrip is built last because its list needs all seven
    ''' tab objects. The configuration passed in is kept in _cfg and reaches the strip's key
    ''' handling in the final statement. No project values are read here; controls are only created
    ''' and configured.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      ' _cfg is set before anything else so it already holds the configuration when
      ' Tabs.UseCustomKeyHandlers(_cfg) runs as the last statement. If this line moved below that
      ' call, the strip would receive whatever the field held before, not the configuration passed
      ' to this constructor.
      _cfg = configuration

      ' The three header labels take their fonts from StyleHelper.GetFont with sizes 14, 12 and
      ' 8.25, for title, subtitle and user line, so the title is the largest and the user line the
      ' smallest. 14 and 12 are Integer literals widened to the parameter type, while 8.25F is a
      ' Single literal. Only the title gets fixed caption text here.
      HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Project Details"}
      ' The subtitle label is given a font and a yellow colour but no Caption in this constructor.
      ' It shows no text until some other code sets it.
      HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is built once, by concatenation, at construction. A user whose DisplayName is
      ' "A" and UserRole is "B" gives "A - B". Later changes to WFSV.CurrentUser do not update
      ' this label. AutoSize is turned off so the label keeps the size it is given rather than
      ' shrinking to fit its text, which leaves room for TopRight alignment to push the text to
      ' the right edge.
      HeaderPanelUserInfoLabel = New Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' Each of the seven tabs gets its Name from a TAB_ constant and a Caption for display. Code
      ' that finds a tab must go by the constant, not the caption. TAB_MAIN is also passed to the
      ' TabStrip as its second argument at the end of this constructor.
      MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_MAIN, .Caption = "Main Details"}
      ' Each tab, button and field control in this constructor is placed in the "Projects"
      ' security group on the line right after it is created, as this line does for MainTab. A
      ' control added here without the matching line would not join that group. The header labels
      ' are the only controls here left out of this pattern.
      MainTab.ControlPermissions.SecurityGroup = "Projects"
      ' The tab fields are created in the same order in which they later appear in the list given
      ' to the TabStrip: main, actions, extensions, related, child, quality, legacy.
      ProjectActionTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTACTION, .Caption = "Actions"}
      ProjectActionTab.ControlPermissions.SecurityGroup = "Projects"
      ClientExtensionTypeTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_CLIENTEXTENSIONTYPE, .Caption = "Extensions"}
      ClientExtensionTypeTab.ControlPermissions.SecurityGroup = "Projects"
      Project_RelatedTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECT_RELATED, .Caption = "Related Projects"}
      Project_RelatedTab.ControlPermissions.SecurityGroup = "Projects"
      Project_ChildTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECT_CHILD, .Caption = "Child Projects"}
      Project_ChildTab.ControlPermissions.SecurityGroup = "Projects"
      ProjectQualityTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTQUALITY, .Caption = "Quality"}
      ProjectQualityTab.ControlPermissions.SecurityGroup = "Projects"
      ' LegacyProjectTab is the seventh and last tab. The TabStrip receives its tabs from the
      ' explicit list at the end, so adding a tab here also means adding it to that list, or the
      ' strip never holds it.
      LegacyProjectTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_LEGACYPROJECT, .Caption = "Legacy Projects"}
      LegacyProjectTab.ControlPermissions.SecurityGroup = "Projects"

      ' The two Save buttons leave Name unset and are marked IsDataAction. So are
      ' AddProjectActionButton, DeleteProjectButton and AssignedToUIDSelector_Button; those five
      ' are the only controls here with IsDataAction set to True. The ampersand in "&Save" and
      ' "&Cancel" follows the WinForms convention of marking the next letter, here S and C, as the
      ' keyboard mnemonic.
      MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Projects"
      ' Each button in this constructor sets DefaultTabStop to False. The toolbar-style buttons
      ' use height 29. The two ">>" buttons and the "..." button use 23, the height of the
      ' single-line field controls.
      MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      MainCancelButton.ControlPermissions.SecurityGroup = "Projects"
      ' The second Save/Cancel pair repeats the first pair's caption, height and Name settings
      ' exactly; only the field that holds each button differs. Code telling the main pair from
      ' the actions pair must use the field, because Name and Caption are the same for both.
      ProjectActionSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      ProjectActionSaveButton.ControlPermissions.SecurityGroup = "Projects"
      ProjectActionCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      ProjectActionCancelButton.ControlPermissions.SecurityGroup = "Projects"
      ' The Name strings from here on are upper-case keys. Any rename must be mirrored wherever
      ' the same key is defined, or code that matches on the key stops finding the button.
      EditProjectButton = New Buttons.Button With {.Name = "EDITPROJECTBUTTON", .Caption = "Edit Project", .Height = 29, .DefaultTabStop = False}
      EditProjectButton.ControlPermissions.SecurityGroup = "Projects"
      ' AddProjectActionButton is the only Add button marked IsDataAction. AddTimesheetButton and
      ' AddProjectButton below leave it unset.
      AddProjectActionButton = New Buttons.Button With {.Name = "ADDPROJECTACTIONBUTTON", .IsDataAction = True, .Caption = "Add Action", .Height = 29, .DefaultTabStop = False}
      AddProjectActionButton.ControlPermissions.SecurityGroup = "Projects"
      ' AddTimesheetButton, AddProjectButton, ViewTaxReturnButton and EditLegacyProjectButton set
      ' only Name, Caption, Height and DefaultTabStop. They differ only in those strings.
      AddTimesheetButton = New Buttons.Button With {.Name = "ADDTIMESHEETBUTTON", .Caption = "Add Timesheet", .Height = 29, .DefaultTabStop = False}
      AddTimesheetButton.ControlPermissions.SecurityGroup = "Projects"
      AddProjectButton = New Buttons.Button With {.Name = "ADDPROJECTBUTTON", .Caption = "Add Project", .Height = 29, .DefaultTabStop = False}
      AddProjectButton.ControlPermissions.SecurityGroup = "Projects"
      ViewTaxReturnButton = New Buttons.Button With {.Name = "VIEWTAXRETURNBUTTON", .Caption = "View Tax Return", .Height = 29, .DefaultTabStop = False}
      ViewTaxReturnButton.ControlPermissions.SecurityGroup = "Projects"
      ' The caption "Legacy Project" does not match the Name "EDITLEGACYPROJECTBUTTON". Anything
      ' locating this button should use the Name or the field, not the text the user sees.
      EditLegacyProjectButton = New Buttons.Button With {.Name = "EDITLEGACYPROJECTBUTTON", .Caption = "Legacy Project", .Height = 29, .DefaultTabStop = False}
      EditLegacyProjectButton.ControlPermissions.SecurityGroup = "Projects"
      ' DeleteProjectButton is one of the five IsDataAction controls, together with both Save
      ' buttons, AddProjectActionButton and AssignedToUIDSelector_Button.
      DeleteProjectButton = New Buttons.Button With {.Name = "DELETEPROJECTBUTTON", .IsDataAction = True, .Caption = "Delete Project", .Height = 29, .DefaultTabStop = False}
      DeleteProjectButton.ControlPermissions.SecurityGroup = "Projects"
      ' Both ">>" buttons have identical captions and height 23, matching the 23-high text boxes,
      ' so they line up with a field row. They can be told apart only by their MAIN_-prefixed Name
      ' or their field.
      Main_EditParentProjectButton = New Buttons.Button With {.Name = "MAIN_EDITPARENTPROJECTBUTTON", .Caption = ">>", .Height = 23, .DefaultTabStop = False}
      Main_EditParentProjectButton.ControlPermissions.SecurityGroup = "Projects"
      Main_EditClientButton = New Buttons.Button With {.Name = "MAIN_EDITCLIENTBUTTON", .Caption = ">>", .Height = 23, .DefaultTabStop = False}
      Main_EditClientButton.ControlPermissions.SecurityGroup = "Projects"
      ' This is the only button whose Name carries the CLIENTEXTENSIONTYPE_ prefix, with the type
      ' name appearing twice. It must be kept exactly as written, because the Name is matched as a
      ' key.
      ClientExtensionType_AddClientExtensionTypeButton = New Buttons.Button With {.Name = "CLIENTEXTENSIONTYPE_ADDCLIENTEXTENSIONTYPEBUTTON", .Caption = "Add Extension", .Height = 29, .DefaultTabStop = False}
      ClientExtensionType_AddClientExtensionTypeButton.ControlPermissions.SecurityGroup = "Projects"

      ' From AssignedToTeamRoleNameTextBox to WorkflowTypeNameTextBox, each field follows the same
      ' pattern. The control's Name equals its field name and its height is 23. It joins the
      ' "Projects" group and gets a design permission of ReadOnly. Its Label has a caption ending
      ' in a colon. The fields are created in alphabetical order of their names. Only the control,
      ' never its label, receives DesignPermissionType.
      AssignedToTeamRoleNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AssignedToTeamRoleNameTextBox", .Height = 23}
      AssignedToTeamRoleNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      AssignedToTeamRoleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AssignedToTeamRoleNameTextBox_Label = New Labels.Label With {.Caption = "Assigned To Team Role:"}
      AssignedToTeamRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' NonMaskedTextBox is used for free text such as names and statuses. The masked variants
      ' further down are used only where a number or a date is held.
      AssignedToWorkflowStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AssignedToWorkflowStatusNameTextBox", .Height = 23}
      AssignedToWorkflowStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      AssignedToWorkflowStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AssignedToWorkflowStatusNameTextBox_Label = New Labels.Label With {.Caption = "Assigned To Workflow Status:"}
      AssignedToWorkflowStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' MaskedNumericTextBox(Of Integer) holds whole numbers only. "n0" is the .NET number format
      ' with group separators and no decimals, so 12345 shows as 12,345 under an English culture.
      CCHFormIDTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "CCHFormIDTextBox", .FormatString = "n0", .Height = 23}
      CCHFormIDTextBox.ControlPermissions.SecurityGroup = "Projects"
      CCHFormIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHFormIDTextBox_Label = New Labels.Label With {.Caption = "CCH Form ID:"}
      CCHFormIDTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ClientNameTextBox and ClientRefTextBox are two separate text fields with their own labels
      ' "Client:" and "Client Ref:". Both follow the same ReadOnly pattern.
      ClientNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ClientNameTextBox_Label = New Labels.Label With {.Caption = "Client:"}
      ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ClientRefTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ClientRefTextBox", .Height = 23}
      ClientRefTextBox.ControlPermissions.SecurityGroup = "Projects"
      ClientRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ClientRefTextBox_Label = New Labels.Label With {.Caption = "Client Ref:"}
      ClientRefTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' Using Date? lets the box hold Nothing, so a project without this date leaves it empty
      ' instead of showing Date's default value. "dd MMM yyyy" gives a two-digit day, the month's
      ' abbreviated name from the current culture, and a four-digit year.
      CompositeDueDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "CompositeDueDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      CompositeDueDateTextBox.ControlPermissions.SecurityGroup = "Projects"
      CompositeDueDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CompositeDueDateTextBox_Label = New Labels.Label With {.Caption = "Composite Due Date:"}
      CompositeDueDateTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' CurrentCountryNameTextBox, FilingMethodNameTextBox and the other ...Name boxes are plain
      ' text even where the value comes from a lookup. Each is built the same way as the fields
      ' above it.
      CurrentCountryNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CurrentCountryNameTextBox", .Height = 23}
      CurrentCountryNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      CurrentCountryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CurrentCountryNameTextBox_Label = New Labels.Label With {.Caption = "Current Country:"}
      CurrentCountryNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      FilingMethodNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "FilingMethodNameTextBox", .Height = 23}
      FilingMethodNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      FilingMethodNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FilingMethodNameTextBox_Label = New Labels.Label With {.Caption = "Filing Method:"}
      FilingMethodNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' FormQtyTextBox is another whole-number field formatted with "n0", so a fractional quantity
      ' cannot be held by this Integer-typed box.
      FormQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "FormQtyTextBox", .FormatString = "n0", .Height = 23}
      FormQtyTextBox.ControlPermissions.SecurityGroup = "Projects"
      FormQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FormQtyTextBox_Label = New Labels.Label With {.Caption = "Form Qty:"}
      FormQtyTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' InHouseDaysTextBox uses Decimal with "n1", one decimal place, so 2.74 days shows as 2.7.
      ' InHouseKPIDaysTextBox below uses Integer with "n0", so the in-house figure can carry a
      ' fraction while the KPI figure is whole.
      InHouseDaysTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "InHouseDaysTextBox", .FormatString = "n1", .Height = 23}
      InHouseDaysTextBox.ControlPermissions.SecurityGroup = "Projects"
      InHouseDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      InHouseDaysTextBox_Label = New Labels.Label With {.Caption = "In House Days:"}
      InHouseDaysTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' InHouseKPIDaysTextBox has the same type and format as CCHFormIDTextBox and FormQtyTextBox:
      ' Integer with "n0".
      InHouseKPIDaysTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "InHouseKPIDaysTextBox", .FormatString = "n0", .Height = 23}
      InHouseKPIDaysTextBox.ControlPermissions.SecurityGroup = "Projects"
      InHouseKPIDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      InHouseKPIDaysTextBox_Label = New Labels.Label With {.Caption = "In House KPI Days:"}
      InHouseKPIDaysTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' InHouseKPIStatusNameTextBox is a plain text field. The KPI status is shown as a name, not
      ' as a code or colour.
      InHouseKPIStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "InHouseKPIStatusNameTextBox", .Height = 23}
      InHouseKPIStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      InHouseKPIStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      InHouseKPIStatusNameTextBox_Label = New Labels.Label With {.Caption = "In House KPI Status:"}
      InHouseKPIStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' IsUrgentCheckBox is the only checkbox among the main fields. It uses the full
      ' RalnoRo.WinForms.Controls.CheckBoxes.CheckBox path, while the other controls use the
      ' shorter names made available by the Imports. It still gets height 23 and the same ReadOnly
      ' design permission as the text boxes.
      IsUrgentCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsUrgentCheckBox", .Height = 23}
      IsUrgentCheckBox.ControlPermissions.SecurityGroup = "Projects"
      IsUrgentCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      IsUrgentCheckBox_Label = New Labels.Label With {.Caption = "Urgent:"}
      IsUrgentCheckBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' KPIDeliveryDateTextBox is the second of three Date? fields with the "dd MMM yyyy" format.
      ' A change to the date display format has to be repeated in each of them.
      KPIDeliveryDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "KPIDeliveryDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      KPIDeliveryDateTextBox.ControlPermissions.SecurityGroup = "Projects"
      KPIDeliveryDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      KPIDeliveryDateTextBox_Label = New Labels.Label With {.Caption = "KPI Delivery Date:"}
      KPIDeliveryDateTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' NotesTextBox is the only multi-line field. Its height of 69 is three times the 23 used by
      ' single-line fields, so it takes the space of three rows.
      NotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 69}
      NotesTextBox.ControlPermissions.SecurityGroup = "Projects"
      NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NotesTextBox_Label = New Labels.Label With {.Caption = "Notes:"}
      NotesTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' OfficeNameTextBox follows the plain-text pattern. Its label caption is just "Office:".
      OfficeNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "OfficeNameTextBox", .Height = 23}
      OfficeNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      OfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OfficeNameTextBox_Label = New Labels.Label With {.Caption = "Office:"}
      OfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' OriginalDueDateTextBox is the third Date? field and uses the same format as
      ' CompositeDueDateTextBox and KPIDeliveryDateTextBox.
      OriginalDueDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "OriginalDueDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      OriginalDueDateTextBox.ControlPermissions.SecurityGroup = "Projects"
      OriginalDueDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OriginalDueDateTextBox_Label = New Labels.Label With {.Caption = "Original Due Date:"}
      OriginalDueDateTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' The main tab shows the parent project's short name, while the related-projects grid
      ' further down shows a PARENTPROJECTFULLNAME column. The two screens therefore read
      ' different fields for the parent.
      ParentProjectShortNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ParentProjectShortNameTextBox", .Height = 23}
      ParentProjectShortNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ParentProjectShortNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ParentProjectShortNameTextBox_Label = New Labels.Label With {.Caption = "Parent Project:"}
      ParentProjectShortNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ProjectComplexityNameTextBox and the notes box below it sit together. They use the same
      ' "Project Complexity" wording in their labels.
      ProjectComplexityNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectComplexityNameTextBox", .Height = 23}
      ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectComplexityNameTextBox_Label = New Labels.Label With {.Caption = "Project Complexity:"}
      ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ProjectComplexityNotesTextBox is single-line at height 23, unlike NotesTextBox, so longer
      ' complexity notes are shown on one line.
      ProjectComplexityNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectComplexityNotesTextBox", .Height = 23}
      ProjectComplexityNotesTextBox.ControlPermissions.SecurityGroup = "Projects"
      ProjectComplexityNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectComplexityNotesTextBox_Label = New Labels.Label With {.Caption = "Project Complexity Notes:"}
      ProjectComplexityNotesTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ProjectNameTextBox gets the caption "Project:". The grids below use the same caption for
      ' their PROJECTNAME columns.
      ProjectNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectNameTextBox", .Height = 23}
      ProjectNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ProjectNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectNameTextBox_Label = New Labels.Label With {.Caption = "Project:"}
      ProjectNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ProjectStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectStatusNameTextBox", .Height = 23}
      ProjectStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ProjectStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectStatusNameTextBox_Label = New Labels.Label With {.Caption = "Project Status:"}
      ProjectStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ProjectTypeFullNameTextBox shows the full project type name, while the grids further down
      ' show a PROJECTTYPECODE column instead.
      ProjectTypeFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectTypeFullNameTextBox", .Height = 23}
      ProjectTypeFullNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      ProjectTypeFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectTypeFullNameTextBox_Label = New Labels.Label With {.Caption = "Project Type:"}
      ProjectTypeFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' RoleKPIDaysTextBox is Integer with "n0". TeamRoleDaysTextBox below is Decimal with "n1",
      ' so role KPI days are whole numbers and team role days may carry one decimal place.
      RoleKPIDaysTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "RoleKPIDaysTextBox", .FormatString = "n0", .Height = 23}
      RoleKPIDaysTextBox.ControlPermissions.SecurityGroup = "Projects"
      RoleKPIDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      RoleKPIDaysTextBox_Label = New Labels.Label With {.Caption = "Role KPI Days:"}
      RoleKPIDaysTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      RoleKPIStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "RoleKPIStatusNameTextBox", .Height = 23}
      RoleKPIStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      RoleKPIStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      RoleKPIStatusNameTextBox_Label = New Labels.Label With {.Caption = "Role KPI Status:"}
      RoleKPIStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' TaxAuthorityNameTextBox follows the plain-text pattern. The same authority name appears as
      ' a TAXAUTHORITYNAME column in three of the grids below.
      TaxAuthorityNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxAuthorityNameTextBox", .Height = 23}
      TaxAuthorityNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      TaxAuthorityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxAuthorityNameTextBox_Label = New Labels.Label With {.Caption = "Tax Authority:"}
      TaxAuthorityNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' The tax year is held as plain text, not in a numeric box, so no number format or grouping
      ' is applied to it.
      TaxYearTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxYearTextTextBox", .Height = 23}
      TaxYearTextTextBox.ControlPermissions.SecurityGroup = "Projects"
      TaxYearTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxYearTextTextBox_Label = New Labels.Label With {.Caption = "Tax Year:"}
      TaxYearTextTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' TeamRoleDaysTextBox uses Decimal with "n1", so 1.25 keeps one decimal place on display,
      ' for example 1.3 or 1.2 depending on the rounding of the format applied.
      TeamRoleDaysTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TeamRoleDaysTextBox", .FormatString = "n1", .Height = 23}
      TeamRoleDaysTextBox.ControlPermissions.SecurityGroup = "Projects"
      TeamRoleDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TeamRoleDaysTextBox_Label = New Labels.Label With {.Caption = "Team Role Days:"}
      TeamRoleDaysTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' WorkflowTypeNameTextBox is the last field in the alphabetical run. The
      ' AssignedToUIDSelector block below comes after it.
      WorkflowTypeNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "WorkflowTypeNameTextBox", .Height = 23}
      WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Projects"
      WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      WorkflowTypeNameTextBox_Label = New Labels.Label With {.Caption = "Workflow Type:"}
      WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

      ' AssignedToUIDSelector is a NonMaskedTextBox with the same ReadOnly design permission as
      ' the other fields.
      AssignedToUIDSelector = New TextBoxes.NonMaskedTextBox With {.Name = "AssignedToUIDSelector", .Height = 23}
      AssignedToUIDSelector.ControlPermissions.SecurityGroup = "Projects"
      AssignedToUIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AssignedToUIDSelector_Label = New Labels.Label With {.Caption = "Assigned To UID:"}
      AssignedToUIDSelector_Label.ControlPermissions.SecurityGroup = "Projects"

      AssignedToUIDSelector = New TextBoxes.NonMaskedTextBox With {.Name = "AssignedToUIDSelector", .Height = 23}
      AssignedToUIDSelector.ControlPermissions.SecurityGroup = "Projects"
      AssignedToUIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ' The "..." button is the only button given an explicit Width: 29, the same as its height on
      ' the toolbar-style buttons. Its height of 23 matches the field beside it. It is one of the
      ' five IsDataAction controls.
      AssignedToUIDSelector_Button = New Buttons.Button With {.Name = "AssignedToUIDSelector_Button", .Caption = "...", .Height = 23, .Width = 29, .IsDataAction = True}
      AssignedToUIDSelector_Button.ControlPermissions.SecurityGroup = "Projects"
      ' This label's caption is "File Holder: ", and that is the caption the
      ' AssignedToUIDSelector_Label field holds once this block has run.
      AssignedToUIDSelector_Label = New Labels.Label With {.Caption = "File Holder: "}
      AssignedToUIDSelector_Label.ControlPermissions.SecurityGroup = "Projects"

      ' ProjectActionGrid (ProjectAction_List)
      ProjectActionGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Each of the six grids starts with the same six System columns: ISVALID, HASCHANGED,
      ' ISDELETED, ERRORFLAG, ERRORBUTTON and ERRORTEXT. All are Hidden, have no caption, and pass
      ' Nothing in the security-group slot where data columns pass "Projects". GridColumn takes
      ' its 25 arguments by position, so a value placed one slot off shifts every value after it.
      ProjectActionGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ISDELETED, like the other System columns, uses ColumnType.System with
      ' PermissionType.Hidden.
      ProjectActionGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ERRORFLAG and COLUMN_ERRORTEXT have no width. Of the six System columns, only
      ' COLUMN_ERRORBUTTON is given one.
      ProjectActionGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ERRORBUTTON is the only System column with a width, 21, and the only column pinned
      ' Left. PinnedColumnPosition is Telerik's enum, and a pinned column stays in place while the
      ' rest of the grid scrolls horizontally.
      ProjectActionGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ERRORTEXT closes the System block. Data columns follow, starting with hidden Text
      ' columns.
      ProjectActionGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hidden Text columns such as ASSIGNTOUID carry values in each row without showing them.
      ' Unlike the System columns, they do pass "Projects" as their security group.
      ProjectActionGrid_Columns.AssignToUID = New Grids.GridColumn("ASSIGNTOUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PROJECTACTIONID is the same string the Grid call at the end of this block passes as its
      ' third argument. A rename must change both, or the two no longer match.
      ProjectActionGrid_Columns.ProjectActionID = New Grids.GridColumn("PROJECTACTIONID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Visible data columns pair ColumnType.ReadOnly with PermissionType.ReadOnly. They pass
      ' Nothing for width, which leaves their width to whatever default the grid applies.
      ProjectActionGrid_Columns.WorkflowTypeName = New Grids.GridColumn("WORKFLOWTYPENAME", Grids.ColumnType.ReadOnly, "Workflow Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.WorkflowActionName = New Grids.GridColumn("WORKFLOWACTIONNAME", Grids.ColumnType.ReadOnly, "Workflow Action", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.AssignToWorkflowStatusName = New Grids.GridColumn("ASSIGNTOWORKFLOWSTATUSNAME", Grids.ColumnType.ReadOnly, "Assign To Workflow Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.AssignToTeamRoleName = New Grids.GridColumn("ASSIGNTOTEAMROLENAME", Grids.ColumnType.ReadOnly, "Assign To Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Several columns in this grid share the Assign To prefix, while the main-tab fields use
      ' Assigned To. Each column name must match its field exactly, whatever the caption.
      ProjectActionGrid_Columns.AssignToUserDisplayName = New Grids.GridColumn("ASSIGNTOUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Assign To", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.AddedText = New Grids.GridColumn("ADDEDTEXT", Grids.ColumnType.ReadOnly, "Added", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Separator columns are 5 wide, pass Nothing as security group, and use
      ' ColumnType.Separator. The number at the end of each separator's name keeps names distinct
      ' and must stay as written.
      ProjectActionGrid_Columns.PostSeparator111745 = New Grids.GridColumn("PostSeparator111745", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ISINHOUSE is a CheckBox column, 60 wide and centred. It is the only checkbox in this grid.
      ProjectActionGrid_Columns.IsInHouse = New Grids.GridColumn("ISINHOUSE", Grids.ColumnType.CheckBox, "In House?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectActionGrid_Columns.PostSeparator113171 = New Grids.GridColumn("PostSeparator113171", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Numeric columns are 70 wide and right-aligned, so digits line up. "n1" is passed in both
      ' format slots near the end, so 3.14 reads 3.1 wherever either format is used.
      ProjectActionGrid_Columns.InHouseDays = New Grids.GridColumn("INHOUSEDAYS", Grids.ColumnType.ReadOnly, "In House Days", 70, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' DURATIONDAYS has the same width, alignment and "n1" formats as INHOUSEDAYS, so the two day
      ' figures display alike.
      ProjectActionGrid_Columns.DurationDays = New Grids.GridColumn("DURATIONDAYS", Grids.ColumnType.ReadOnly, "Duration Days", 70, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' Button columns take the grid's name as a prefix in their own name and are pinned Right at
      ' width 29. They pass PermissionType.ReadWrite even though the grid itself is created
      ' ReadOnly. This is the first of the ">>" buttons, whose flag pattern is True, False.
      ProjectActionGrid_Columns.ViewProjectEfficiencyButton = New Grids.GridColumn("PROJECTACTIONGRID_VIEWPROJECTEFFICIENCYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The "X" column is 22 wide and the only grid button in this document whose two flags after
      ' the permission are False, True instead of True, False.
      ProjectActionGrid_Columns.DeleteButton = New Grids.GridColumn("PROJECTACTIONGRID_DELETEBUTTON", Grids.ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Each Grids.Grid call passes the grid's name, its column holder as a Type, the key column
      ' name, PermissionType.ReadOnly and "Projects". The grid is handed only the Type, so every
      ' column it reads from that holder must be assigned above this line.
      ProjectActionGrid = New Grids.Grid("ProjectActionGrid", GetType(ProjectActionGrid_Columns), "PROJECTACTIONID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' ClientExtensionTypeGrid (ClientExtensionType_ByProjectID)
      ClientExtensionTypeGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ClientExtensionTypeGrid repeats the six System columns from the first grid exactly. Only
      ' the holder type they are assigned into changes.
      ClientExtensionTypeGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CLIENTEXTENSIONTYPEID matches the key string passed to the Grid call for this grid.
      ClientExtensionTypeGrid_Columns.ClientExtensionTypeID = New Grids.GridColumn("CLIENTEXTENSIONTYPEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' FILTERPROJECTID is hidden here and also appears, hidden, in the related-projects grid.
      ' TRAFFICLIGHTID is hidden in this grid and in the related, child and quality grids.
      ClientExtensionTypeGrid_Columns.FilterProjectID = New Grids.GridColumn("FILTERPROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.TrafficLightID = New Grids.GridColumn("TRAFFICLIGHTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.ClientName = New Grids.GridColumn("CLIENTNAME", Grids.ColumnType.ReadOnly, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This grid uses a TAXYEAR column, while the related, child and legacy grids use
      ' TAXYEARTEXT. A shared change to the tax year column has to respect both names.
      ClientExtensionTypeGrid_Columns.TaxYear = New Grids.GridColumn("TAXYEAR", Grids.ColumnType.ReadOnly, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.TaxAuthorityName = New Grids.GridColumn("TAXAUTHORITYNAME", Grids.ColumnType.ReadOnly, "Tax Authority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.ProjectTypeCode = New Grids.GridColumn("PROJECTTYPECODE", Grids.ColumnType.ReadOnly, "Project Type Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The separator here is placed before EXTENSIONTYPENAME. The first grid's separators are
      ' named PostSeparator, while this one is PreSeparator.
      ClientExtensionTypeGrid_Columns.PreSeparator112625 = New Grids.GridColumn("PreSeparator112625", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ClientExtensionTypeGrid_Columns.ExtensionTypeName = New Grids.GridColumn("EXTENSIONTYPENAME", Grids.ColumnType.ReadOnly, "Extension Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' EXTENSIONDATE is 90 wide with "dd MMM yyyy" in both format slots. That width is used for
      ' every date column in these grids.
      ClientExtensionTypeGrid_Columns.ExtensionDate = New Grids.GridColumn("EXTENSIONDATE", Grids.ColumnType.ReadOnly, "Extension Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ClientExtensionTypeGrid_Columns.ExtensionStatusName = New Grids.GridColumn("EXTENSIONSTATUSNAME", Grids.ColumnType.ReadOnly, "Extension Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This ">>" button column has the same width, pinning and flags as the other edit buttons.
      ' Only its name prefix, CLIENTEXTENSIONTYPEGRID_, differs.
      ClientExtensionTypeGrid_Columns.EditClientExtensionTypeButton = New Grids.GridColumn("CLIENTEXTENSIONTYPEGRID_EDITCLIENTEXTENSIONTYPEBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The key column "CLIENTEXTENSIONTYPEID" matches the hidden column defined above.
      ClientExtensionTypeGrid = New Grids.Grid("ClientExtensionTypeGrid", GetType(ClientExtensionTypeGrid_Columns), "CLIENTEXTENSIONTYPEID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' Project_RelatedGrid (Project_RelatedList)
      Project_RelatedGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CLIENTID, FILTERPROJECTID, PROJECTID and TRAFFICLIGHTID are hidden in the related grid.
      ' PROJECTID is also the key passed to the Grid call below.
      Project_RelatedGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.FilterProjectID = New Grids.GridColumn("FILTERPROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.TrafficLightID = New Grids.GridColumn("TRAFFICLIGHTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.TaxYearText = New Grids.GridColumn("TAXYEARTEXT", Grids.ColumnType.ReadOnly, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.TaxAuthorityName = New Grids.GridColumn("TAXAUTHORITYNAME", Grids.ColumnType.ReadOnly, "Tax Authority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.ProjectTypeCode = New Grids.GridColumn("PROJECTTYPECODE", Grids.ColumnType.ReadOnly, "Project Type Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CHILDPROJECTCOUNT is the only "n0" column in the grids, 70 wide and right-aligned, so a
      ' count of 1200 reads 1,200 under an English culture.
      Project_RelatedGrid_Columns.ChildProjectCount = New Grids.GridColumn("CHILDPROJECTCOUNT", Grids.ColumnType.ReadOnly, "Child Project Count", 70, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Project_RelatedGrid_Columns.ProjectName = New Grids.GridColumn("PROJECTNAME", Grids.ColumnType.ReadOnly, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COMPLETEDDATE is 90 wide and uses the date-only format in both slots.
      Project_RelatedGrid_Columns.CompletedDate = New Grids.GridColumn("COMPLETEDDATE", Grids.ColumnType.ReadOnly, "Completed Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' The four user columns, Frontloader, Preparer, Reviewer and Signer, show display names. The
      ' same four also appear in the legacy grid.
      Project_RelatedGrid_Columns.FrontloaderUserDisplayName = New Grids.GridColumn("FRONTLOADERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Frontloader", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.PreparerUserDisplayName = New Grids.GridColumn("PREPARERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Preparer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.ReviewerUserDisplayName = New Grids.GridColumn("REVIEWERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Reviewer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.SignerUserDisplayName = New Grids.GridColumn("SIGNERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Signer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PARENTPROJECTFULLNAME shows the parent's full name, unlike the short name used on the main
      ' tab.
      Project_RelatedGrid_Columns.ParentProjectFullName = New Grids.GridColumn("PARENTPROJECTFULLNAME", Grids.ColumnType.ReadOnly, "Parent Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.PreSeparator113501 = New Grids.GridColumn("PreSeparator113501", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.AssignedToWorkflowStatusName = New Grids.GridColumn("ASSIGNEDTOWORKFLOWSTATUSNAME", Grids.ColumnType.ReadOnly, "Assigned To Workflow Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.AssignedToUserDisplayName = New Grids.GridColumn("ASSIGNEDTOUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Assigned To", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_RelatedGrid_Columns.ProjectStatusName = New Grids.GridColumn("PROJECTSTATUSNAME", Grids.ColumnType.ReadOnly, "Project Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The edit button name is prefixed PROJECT_RELATEDGRID_, while the child grid's otherwise
      ' identical button is prefixed PROJECT_CHILDGRID_. That prefix is the only thing telling the
      ' two apart.
      Project_RelatedGrid_Columns.EditProjectButton = New Grids.GridColumn("PROJECT_RELATEDGRID_EDITPROJECTBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The related and child grids both key on "PROJECTID", so a row in either is identified by a
      ' project id.
      Project_RelatedGrid = New Grids.Grid("Project_RelatedGrid", GetType(Project_RelatedGrid_Columns), "PROJECTID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' Project_ChildGrid (Project_ChildList)
      Project_ChildGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PARENTPROJECTID is hidden in the child grid alongside PROJECTID and TRAFFICLIGHTID. The
      ' child grid has no client column, unlike the related grid.
      Project_ChildGrid_Columns.ParentProjectID = New Grids.GridColumn("PARENTPROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.TrafficLightID = New Grids.GridColumn("TRAFFICLIGHTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.TaxYearText = New Grids.GridColumn("TAXYEARTEXT", Grids.ColumnType.ReadOnly, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.ProjectTypeCode = New Grids.GridColumn("PROJECTTYPECODE", Grids.ColumnType.ReadOnly, "Project Type Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.ProjectName = New Grids.GridColumn("PROJECTNAME", Grids.ColumnType.ReadOnly, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.AssignedToWorkflowStatusName = New Grids.GridColumn("ASSIGNEDTOWORKFLOWSTATUSNAME", Grids.ColumnType.ReadOnly, "Assigned To Workflow Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.AssignedToUserDisplayName = New Grids.GridColumn("ASSIGNEDTOUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Assigned To", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The child grid shows fewer columns than the related grid: no tax authority, user roles or
      ' completed date. It ends with the same status pair and edit button.
      Project_ChildGrid_Columns.ProjectStatusName = New Grids.GridColumn("PROJECTSTATUSNAME", Grids.ColumnType.ReadOnly, "Project Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Project_ChildGrid_Columns.EditProjectButton = New Grids.GridColumn("PROJECT_CHILDGRID_EDITPROJECTBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This Grid call differs from the related grid's only in name and column holder type.
      Project_ChildGrid = New Grids.Grid("Project_ChildGrid", GetType(Project_ChildGrid_Columns), "PROJECTID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' ProjectQualityGrid (ProjectQuality_List)
      ProjectQualityGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CANEDITPROJECTQUALITY, ISNOTREQUIRED and ISTODO are hidden Text columns. Each row carries
      ' these values without showing them.
      ProjectQualityGrid_Columns.CanEditProjectQuality = New Grids.GridColumn("CANEDITPROJECTQUALITY", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.IsNotRequired = New Grids.GridColumn("ISNOTREQUIRED", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.IsToDo = New Grids.GridColumn("ISTODO", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PROJECTQUALITYID matches the key string passed to ProjectQualityGrid below.
      ProjectQualityGrid_Columns.ProjectQualityID = New Grids.GridColumn("PROJECTQUALITYID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.TeamMemberUID = New Grids.GridColumn("TEAMMEMBERUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.TeamRoleID = New Grids.GridColumn("TEAMROLEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.TrafficLightID = New Grids.GridColumn("TRAFFICLIGHTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' TEAMROLENAME and TEAMMEMBERUSERDISPLAYNAME are the first visible columns, followed by a
      ' separator before JOBTITLEGROUPNAME.
      ProjectQualityGrid_Columns.TeamRoleName = New Grids.GridColumn("TEAMROLENAME", Grids.ColumnType.ReadOnly, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn("TEAMMEMBERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.PostSeparator118485 = New Grids.GridColumn("PostSeparator118485", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.JobTitleGroupName = New Grids.GridColumn("JOBTITLEGROUPNAME", Grids.ColumnType.ReadOnly, "Job Title Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The three composite rating columns show text, not numbers, so no format string or right
      ' alignment is set for them.
      ProjectQualityGrid_Columns.CompositeWorkQualityRatingText = New Grids.GridColumn("COMPOSITEWORKQUALITYRATINGTEXT", Grids.ColumnType.ReadOnly, "Composite Work Quality Rating", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.CompositePaperQualityRatingText = New Grids.GridColumn("COMPOSITEPAPERQUALITYRATINGTEXT", Grids.ColumnType.ReadOnly, "Composite Paper Quality Rating", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.CompositeCommsQualityRatingText = New Grids.GridColumn("COMPOSITECOMMSQUALITYRATINGTEXT", Grids.ColumnType.ReadOnly, "Composite Comms Quality Rating", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.CompositeShortAssessmentNotes = New Grids.GridColumn("COMPOSITESHORTASSESSMENTNOTES", Grids.ColumnType.ReadOnly, "Composite Short Assessment Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.CompletedUserDisplayName = New Grids.GridColumn("COMPLETEDUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Completed", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COMPLETEDDATETIME uses the date-only "dd MMM yyyy" format, so the time-of-day part of the
      ' value is not shown in the grid.
      ProjectQualityGrid_Columns.CompletedDateTime = New Grids.GridColumn("COMPLETEDDATETIME", Grids.ColumnType.ReadOnly, "Completed Date Time", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ProjectQualityGrid_Columns.PreSeparator118489 = New Grids.GridColumn("PreSeparator118489", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectQualityGrid_Columns.QualityTeamRoleName = New Grids.GridColumn("QUALITYTEAMROLENAME", Grids.ColumnType.ReadOnly, "Quality Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COMPOSITEEFFICIENCYHOURS is the quality grid's only numeric column: "n1", 70 wide and
      ' right-aligned, so 7.25 hours shows with one decimal place.
      ProjectQualityGrid_Columns.CompositeEfficiencyHours = New Grids.GridColumn("COMPOSITEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Composite Efficiency Hours", 70, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectQualityGrid_Columns.ProjectQualityStatusName = New Grids.GridColumn("PROJECTQUALITYSTATUSNAME", Grids.ColumnType.ReadOnly, "Project Quality Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The edit button keeps the usual ">>" layout. The more-actions dropdown column below is
      ' also pinned Right.
      ProjectQualityGrid_Columns.EditProjectQualityButton = New Grids.GridColumn("PROJECTQUALITYGRID_EDITPROJECTQUALITYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The list is built locally and used only as an argument to the dropdown column below. Only
      ' the efficiency item passes True in the flag after "Projects"; both Not Required items pass
      ' False. Item names follow the grid-prefix pattern of the button columns.
      Dim projectQualityMenuItems As New List(Of Grids.DropDownButtonMenuItem) From {
        New Grids.DropDownButtonMenuItem("PROJECTQUALITYGRID_VIEWPROJECTEFFICIENCYBUTTON", "Efficiency >>", Nothing, "GridDropdownButton", "Projects", True, False, Grids.DropDownButtonMenuItemType.Button, Nothing, Nothing),
        New Grids.DropDownButtonMenuItem("PROJECTQUALITYGRID_PROJECTQUALITY_NOTREQUIREDBUTTON", "Not Required", Nothing, "GridDropdownButton", "Projects", False, False, Grids.DropDownButtonMenuItemType.Button, Nothing, Nothing),
        New Grids.DropDownButtonMenuItem("PROJECTQUALITYGRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON", "Undo Not Required", Nothing, "GridDropdownButton", "Projects", False, False, Grids.DropDownButtonMenuItemType.Button, Nothing, Nothing)}
      ' The DropDownButton column is 100 wide with the caption "More >>", and receives
      ' projectQualityMenuItems as its 22nd argument. The list must be built before this line,
      ' which is why it sits just above.
      ProjectQualityGrid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", Grids.ColumnType.DropDownButton, "More >>", 100, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, projectQualityMenuItems, Nothing, Nothing, Nothing)
      ' ProjectQualityGrid keys on "PROJECTQUALITYID" and is otherwise built exactly like the
      ' other five grids.
      ProjectQualityGrid = New Grids.Grid("ProjectQualityGrid", GetType(ProjectQualityGrid_Columns), "PROJECTQUALITYID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' LegacyProjectGrid (LegacyProject_List)
      LegacyProjectGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CLIENTID, LEGACYPROJECTID and PROJECTID are the legacy grid's hidden columns. Unlike the
      ' related, child and quality grids, this grid has no TRAFFICLIGHTID column.
      LegacyProjectGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.LegacyProjectID = New Grids.GridColumn("LEGACYPROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.TaxYearText = New Grids.GridColumn("TAXYEARTEXT", Grids.ColumnType.ReadOnly, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.TaxAuthorityName = New Grids.GridColumn("TAXAUTHORITYNAME", Grids.ColumnType.ReadOnly, "Tax Authority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.ProjectTypeCode = New Grids.GridColumn("PROJECTTYPECODE", Grids.ColumnType.ReadOnly, "Project Type Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.ProjectName = New Grids.GridColumn("PROJECTNAME", Grids.ColumnType.ReadOnly, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.OfficeName = New Grids.GridColumn("OFFICENAME", Grids.ColumnType.ReadOnly, "Office", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The legacy grid adds Tax Contact and Admin user columns to the four role columns it shares
      ' with the related grid.
      LegacyProjectGrid_Columns.TaxContactUserDisplayName = New Grids.GridColumn("TAXCONTACTUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Tax Contact", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.AdminUserDisplayName = New Grids.GridColumn("ADMINUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Admin", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.FrontloaderUserDisplayName = New Grids.GridColumn("FRONTLOADERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Frontloader", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.PreparerUserDisplayName = New Grids.GridColumn("PREPARERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Preparer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.ReviewerUserDisplayName = New Grids.GridColumn("REVIEWERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Reviewer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.SignerUserDisplayName = New Grids.GridColumn("SIGNERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Signer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LegacyProjectGrid_Columns.ProjectComplexityName = New Grids.GridColumn("PROJECTCOMPLEXITYNAME", Grids.ColumnType.ReadOnly, "Project Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' HASPROJECT is a 60-wide centred CheckBox column, laid out like ISINHOUSE in the actions
      ' grid.
      LegacyProjectGrid_Columns.HasProject = New Grids.GridColumn("HASPROJECT", Grids.ColumnType.CheckBox, "Has Project?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The legacy grid's edit button is named LEGACYPROJECTGRID_EDITPROJECTBUTTON. Its grid
      ' prefix separates it from the two PROJECT_ edit buttons.
      LegacyProjectGrid_Columns.EditProjectButton = New Grids.GridColumn("LEGACYPROJECTGRID_EDITPROJECTBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Projects",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' LegacyProjectGrid is the last grid built and keys on "LEGACYPROJECTID", the hidden column
      ' defined above.
      LegacyProjectGrid = New Grids.Grid("LegacyProjectGrid", GetType(LegacyProjectGrid_Columns), "LEGACYPROJECTID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Projects", False, Nothing, Nothing, Nothing, False, False)

      ' The seven tabs are placed in the list in the order MainTab to LegacyProjectTab, and
      ' TAB_MAIN is passed beside them. Each tab object must already exist, because a field still
      ' holding Nothing would go into the list as Nothing.
      Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab, ProjectActionTab, ClientExtensionTypeTab, Project_RelatedTab, Project_ChildTab, ProjectQualityTab, LegacyProjectTab}), TAB_MAIN)
      ' This runs last, after both Tabs and _cfg are set. Moving it above the TabStrip
      ' construction would call it on a Tabs field that does not yet hold the new strip.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

  End Class

End Namespace
