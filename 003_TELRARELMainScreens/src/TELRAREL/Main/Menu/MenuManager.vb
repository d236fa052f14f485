' Builds the application's navigation menus from a fixed tree of sections, subsections and
' options, and hands that tree to a left-side menu and a top menu. CreateMenus assembles the whole
' tree in one MenuList. Most options are added only when IsMenuItemVisible allows them. That check
' looks up the current user's permission for a named security group. Sections and subsections are
' added regardless of permissions, so only the leaf options change from one user to another. Both
' menus are built from the same tree at the end, so they always come from one set of permission
' checks.
Imports TELRAREL.Main.Screens
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers

Namespace Global.TELRAREL.Main.Menu
   ''' <summary>
   ''' Holds no state: every member is Shared, and the menu tree exists only inside a single
   ''' CreateMenus call before it is passed to the two menu controls.
   ''' </summary>
   Public Class MenuManager

      ''' <summary>
      ''' Fills a MenuList in a fixed order, then passes the same list to leftMenu.Create and
      ''' topMenu.Create. Every lookup such as tempMenu("Main") or MenuSubSections("Projects") uses
      ''' a Name string given in an earlier Add or AddSubSection call. Because of that, each section
      ''' must be added before its subsections, and each subsection before its options. The Name
      ''' values work as keys, while TopCaption and LeftCaption are display text. Renaming a Name
      ''' means changing every lookup that uses it.
      ''' </summary>
      Public Shared Sub CreateMenus(ByVal leftMenu As LeftMenu, ByVal topMenu As TopMenu)

         ' Is the single tree that both menus receive. Sections are reached later by their Name
         ' through the list's string indexer, so section names within it must not collide.
         Dim tempMenu As New MenuList(Of MenuSection)

         ' Opens the Main section with Alt+M as its shortcut. The later Reporting, DataAdmin,
         ' TelrarelUsers, Tools and Help sections follow the same pattern with Alt+R, Alt+I,
         ' Alt+U, Alt+T and Alt+H. Any new section needs an Alt letter that none of these use.
         tempMenu.Add(New MenuSection With {.Name = "Main", .TopCaption = "Main", .LeftCaption = "Main", .ShortCutKeyMapping = System.Windows.Forms.Keys.M, .ShortCutKeyModifier = Keys.Alt})
         ' A subsection can share its section's Name ("Main" inside "Main") because subsections
         ' are looked up through that section's own MenuSubSections collection. This subsection is
         ' added unconditionally, even if the user may see none of the options that follow.
         tempMenu("Main").AddSubSection(New MenuSubSection With {.Name = "Main", .TopCaption = "TD&O Submissions", .LeftCaption = "TDO Submissions"})
         ' Each option is gated on one security group string, which must match the group name the
         ' security context knows. An ampersand in TopCaption marks the mnemonic letter of a
         ' Windows Forms menu item, so "&TDO Submissions" is reached with T.
         If IsMenuItemVisible(securityGroup:="TDO Submissions") Then tempMenu("Main").MenuSubSections("Main").AddMenuOption(New MenuOption With {.Name = "TaxReturn_List", .TopCaption = "&TDO Submissions", .LeftCaption = "TDO Submissions"})
         If IsMenuItemVisible(securityGroup:="CCH Tax Return Import Log") Then tempMenu("Main").MenuSubSections("Main").AddMenuOption(New MenuOption With {.Name = "CCHTaxReturnImportLog_Details", .TopCaption = "CC&H Tax Return Import", .LeftCaption = "CCH Tax Return Import"})
         If IsMenuItemVisible(securityGroup:="CCH Tax Return Export Log") Then tempMenu("Main").MenuSubSections("Main").AddMenuOption(New MenuOption With {.Name = "CCHTaxReturnExportLog_Details", .TopCaption = "CCH Tax R&eturn Export", .LeftCaption = "CCH Tax Return Export"})
         ' Is gated on the same "CCH Tax Return Import Log" group as the import log option two
         ' lines above. A user therefore sees both of these options or neither of them.
         If IsMenuItemVisible(securityGroup:="CCH Tax Return Import Log") Then tempMenu("Main").MenuSubSections("Main").AddMenuOption(New MenuOption With {.Name = "TaxReturn_PendingProforma_List", .TopCaption = "&Pending Proforma TDOs", .LeftCaption = "Pending Proforma TDOs"})

         ' The five Projects options each check a different security group. A user can hold any
         ' mix of them, for example "Projects" but not "All Projects".
         tempMenu("Main").AddSubSection(New MenuSubSection With {.Name = "Projects", .TopCaption = "&Projects", .LeftCaption = "Projects"})
         If IsMenuItemVisible(securityGroup:="Projects") Then tempMenu("Main").MenuSubSections("Projects").AddMenuOption(New MenuOption With {.Name = "Project_Fileholder_List", .TopCaption = "To Do List", .LeftCaption = "To Do List"})
         If IsMenuItemVisible(securityGroup:="All Projects") Then tempMenu("Main").MenuSubSections("Projects").AddMenuOption(New MenuOption With {.Name = "Project_List", .TopCaption = "&All Projects", .LeftCaption = "All Projects"})
         If IsMenuItemVisible(securityGroup:="Projects At Risk") Then tempMenu("Main").MenuSubSections("Projects").AddMenuOption(New MenuOption With {.Name = "Project_AtRisk_List", .TopCaption = "P&rojects At Risk", .LeftCaption = "Projects At Risk"})
         If IsMenuItemVisible(securityGroup:="Legacy Projects") Then tempMenu("Main").MenuSubSections("Projects").AddMenuOption(New MenuOption With {.Name = "LegacyProject_List", .TopCaption = "Le&gacy Projects", .LeftCaption = "Legacy Projects"})
         If IsMenuItemVisible(securityGroup:="QA To Do") Then tempMenu("Main").MenuSubSections("Projects").AddMenuOption(New MenuOption With {.Name = "ProjectQuality_List", .TopCaption = "&QA To Do", .LeftCaption = "QA To Do"})

         ' The Clients subsection combines basic client data, the CCH client export log and
         ' extension dates, each under its own group.
         tempMenu("Main").AddSubSection(New MenuSubSection With {.Name = "Clients", .TopCaption = "Cl&ients", .LeftCaption = "Clients"})
         If IsMenuItemVisible(securityGroup:="Clients Basic Info") Then tempMenu("Main").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "Client_List", .TopCaption = "Cli&ents", .LeftCaption = "Clients"})
         If IsMenuItemVisible(securityGroup:="CCH Client Export Log") Then tempMenu("Main").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "CCHClientExportLog_Details", .TopCaption = "CC&H Client Export", .LeftCaption = "CCH Client Export"})
         If IsMenuItemVisible(securityGroup:="Extensions") Then tempMenu("Main").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "ClientExtensionType_List", .TopCaption = "Client E&xtension Dates", .LeftCaption = "Client Extension Dates"})

         ' Most of Client Engagement is gated per feature. The last option, the engagement letter
         ' configuration, depends on the general "Admin" group instead.
         tempMenu("Main").AddSubSection(New MenuSubSection With {.Name = "ClientEngagement", .TopCaption = "Client Engagement", .LeftCaption = "Client Engagement"})
         If IsMenuItemVisible(securityGroup:="Standard Fees") Then tempMenu("Main").MenuSubSections("ClientEngagement").AddMenuOption(New MenuOption With {.Name = "ProjectPrice_List", .TopCaption = "Stan&dard Fees", .LeftCaption = "Standard Fees"})
         If IsMenuItemVisible(securityGroup:="Client Service Fees") Then tempMenu("Main").MenuSubSections("ClientEngagement").AddMenuOption(New MenuOption With {.Name = "ClientPrice_List", .TopCaption = "Cl&ient Service Fees", .LeftCaption = "Client Service Fees"})
         If IsMenuItemVisible(securityGroup:="Engagement Letters") Then tempMenu("Main").MenuSubSections("ClientEngagement").AddMenuOption(New MenuOption With {.Name = "EngagementLetter_List", .TopCaption = "Client Engage&ment Letters", .LeftCaption = "Client Engagement Letters"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("Main").MenuSubSections("ClientEngagement").AddMenuOption(New MenuOption With {.Name = "Config_EngagementLetter_Details", .TopCaption = "Engagement Letter & Inf&o", .LeftCaption = "Engagement Letter & Info"})

         ' Reporting mirrors the Main layout: an unconditional section, unconditional subsections,
         ' and report options each behind a security check.
         tempMenu.Add(New MenuSection With {.Name = "Reporting", .TopCaption = "Reporting", .LeftCaption = "Reporting", .ShortCutKeyMapping = System.Windows.Forms.Keys.R, .ShortCutKeyModifier = Keys.Alt})
         tempMenu("Reporting").AddSubSection(New MenuSubSection With {.Name = "ProjectReporting", .TopCaption = "Pro&ject Reports", .LeftCaption = "Project Reports"})
         If IsMenuItemVisible(securityGroup:="Pipeline And Performance") Then tempMenu("Reporting").MenuSubSections("ProjectReporting").AddMenuOption(New MenuOption With {.Name = "Project_PipelinePerformance_Details", .TopCaption = "Pip&eline & Performance", .LeftCaption = "Pipeline & Performance"})
         ' The DIH and DIR options check separate groups ("Days In House Performance" and "Days In
         ' Role Performance"), so either report can be granted without the other.
         If IsMenuItemVisible(securityGroup:="Days In House Performance") Then tempMenu("Reporting").MenuSubSections("ProjectReporting").AddMenuOption(New MenuOption With {.Name = "Project_DIHKPIPerformance_Details", .TopCaption = "DIH Performance", .LeftCaption = "DIH Performance"})
         If IsMenuItemVisible(securityGroup:="Days In Role Performance") Then tempMenu("Reporting").MenuSubSections("ProjectReporting").AddMenuOption(New MenuOption With {.Name = "Project_DIRKPIPerformance_Details", .TopCaption = "&DIR Performance", .LeftCaption = "DIR Performance"})
         If IsMenuItemVisible(securityGroup:="Days In Role By Team Member") Then tempMenu("Reporting").MenuSubSections("ProjectReporting").AddMenuOption(New MenuOption With {.Name = "Project_DIRKPIPerformanceByTeamMember_Details", .TopCaption = "DIR By Te&am Member", .LeftCaption = "DIR By Team Member"})
         If IsMenuItemVisible(securityGroup:="Project Efficiency Hours") Then tempMenu("Reporting").MenuSubSections("ProjectReporting").AddMenuOption(New MenuOption With {.Name = "ProjectEfficiency_Details", .TopCaption = "Efficiency Hours", .LeftCaption = "Efficiency Hours"})

         tempMenu("Reporting").AddSubSection(New MenuSubSection With {.Name = "TimesheetReporting", .TopCaption = "Times&heet Reports", .LeftCaption = "Timesheet Reports"})
         If IsMenuItemVisible(securityGroup:="Timesheet Compliance") Then tempMenu("Reporting").MenuSubSections("TimesheetReporting").AddMenuOption(New MenuOption With {.Name = "TimesheetKPI_Details", .TopCaption = "Timesheet C&ompliance", .LeftCaption = "Timesheet Compliance"})

         tempMenu("Reporting").AddSubSection(New MenuSubSection With {.Name = "QualityAssessmentReporting", .TopCaption = "&QA Reports", .LeftCaption = "QA Reports"})
         ' This option and the next both test "QA Reporting", so the two QA reports always appear
         ' or vanish together.
         If IsMenuItemVisible(securityGroup:="QA Reporting") Then tempMenu("Reporting").MenuSubSections("QualityAssessmentReporting").AddMenuOption(New MenuOption With {.Name = "ProjectQuality_TeamMemberPerformance_Details", .TopCaption = "QA Performance", .LeftCaption = "QA Performance"})
         If IsMenuItemVisible(securityGroup:="QA Reporting") Then tempMenu("Reporting").MenuSubSections("QualityAssessmentReporting").AddMenuOption(New MenuOption With {.Name = "ProjectQuality_AssessorPerformance_Details", .TopCaption = "&QA Assessor Performance", .LeftCaption = "QA Assessor Performance"})

         ' "My Reports" holds a single option. A user denied "My Performance" still gets this
         ' subsection, but with no options in it.
         tempMenu("Reporting").AddSubSection(New MenuSubSection With {.Name = "TeamMemberReporting", .TopCaption = "My Repor&ts", .LeftCaption = "My Reports"})
         If IsMenuItemVisible(securityGroup:="My Performance") Then tempMenu("Reporting").MenuSubSections("TeamMemberReporting").AddMenuOption(New MenuOption With {.Name = "TeamMemberPerformance_Details", .TopCaption = "&My Performance", .LeftCaption = "My Performance"})

         tempMenu.Add(New MenuSection With {.Name = "DataAdmin", .TopCaption = "Data Admin", .LeftCaption = "Data Admin", .ShortCutKeyMapping = System.Windows.Forms.Keys.I, .ShortCutKeyModifier = Keys.Alt})
         tempMenu("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "CurrencyAdmin", .TopCaption = "Currenc&y Admin", .LeftCaption = "Currency Admin"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "ExchangeRate_List", .TopCaption = "Annual E&xchange Rates", .LeftCaption = "Annual Exchange Rates"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "Currency_List", .TopCaption = "C&urrencies", .LeftCaption = "Currencies"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "CurrencySeries_List", .TopCaption = "Currenc&y Series Names", .LeftCaption = "Currency Series Names"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "ExchangeRateDate_List", .TopCaption = "&Daily Exchange Rates", .LeftCaption = "Daily Exchange Rates"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "ExchangeRateSource_List", .TopCaption = "Exchange Rate S&ources", .LeftCaption = "Exchange Rate Sources"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("DataAdmin").MenuSubSections("CurrencyAdmin").AddMenuOption(New MenuOption With {.Name = "TemplateFile_List", .TopCaption = "Tem&plate Files", .LeftCaption = "Template Files"})

         ' TDO Data Admin mixes four groups: "CCH Export Import Info", "TDO Data Admin", "TDO
         ' Version and Captions" and "System". The Question Sets, Web Screens and Win Screens
         ' options need "System". Help Text and Web Captions need "TDO Version and Captions".
         tempMenu("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "TDODataAdmin", .TopCaption = "T&DO Data Admin", .LeftCaption = "TDO Data Admin"})
         If IsMenuItemVisible(securityGroup:="CCH Export Import Info") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "DBFragmentField_Details", .TopCaption = "CCH Export / I&mport Info", .LeftCaption = "CCH Export / Import Info"})
         If IsMenuItemVisible(securityGroup:="TDO Data Admin") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "Country_List", .TopCaption = "Countries", .LeftCaption = "Countries"})
         If IsMenuItemVisible(securityGroup:="TDO Version and Captions") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "HelpText_List", .TopCaption = "&Help Text", .LeftCaption = "Help Text"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "QuestionSet_List", .TopCaption = "&Question Sets", .LeftCaption = "Question Sets"})
         If IsMenuItemVisible(securityGroup:="TDO Data Admin") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "TaxThreshold_List", .TopCaption = "&Tax Thresholds", .LeftCaption = "Tax Thresholds"})
         If IsMenuItemVisible(securityGroup:="TDO Data Admin") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "TaxReturnType_Details", .TopCaption = "TDO Ve&rsions", .LeftCaption = "TDO Versions"})
         If IsMenuItemVisible(securityGroup:="TDO Data Admin") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "USState_List", .TopCaption = "US St&ates", .LeftCaption = "US States"})
         If IsMenuItemVisible(securityGroup:="TDO Version and Captions") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "TaxReturnTypeCaption_List", .TopCaption = "&Web Captions", .LeftCaption = "Web Captions"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "QuestionScreen_List", .TopCaption = "W&eb Screens", .LeftCaption = "Web Screens"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("TDODataAdmin").AddMenuOption(New MenuOption With {.Name = "WinScreen_List", .TopCaption = "W&in Screens", .LeftCaption = "Win Screens"})

         ' Every User Data Admin option tests the same "User Data Admin" group, so this subsection
         ' is either fully populated or empty.
         tempMenu("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "UserDataAdmin", .TopCaption = "&User Data Admin", .LeftCaption = "User Data Admin"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "TeamLeaveBlackout_List", .TopCaption = "&Blackout Dates", .LeftCaption = "Blackout Dates"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "Affiliation_List", .TopCaption = "Comp&any Affiliations", .LeftCaption = "Company Affiliations"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "JobTitleGroup_List", .TopCaption = "Job Title Peer Groups", .LeftCaption = "Job Title Peer Groups"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "JobTitle_List", .TopCaption = "Job T&itles", .LeftCaption = "Job Titles"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "Office_List", .TopCaption = "&Offices", .LeftCaption = "Offices"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "TeamHoliday_List", .TopCaption = "Public &Holidays", .LeftCaption = "Public Holidays"})
         If IsMenuItemVisible(securityGroup:="User Data Admin") Then tempMenu("DataAdmin").MenuSubSections("UserDataAdmin").AddMenuOption(New MenuOption With {.Name = "Location_List", .TopCaption = "&Work Locations", .LeftCaption = "Work Locations"})

         ' Every Project Data Admin option tests "Project Data Admin", except QA Expectations,
         ' which tests "QA Descriptions".
         tempMenu("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "ProjectDataAdmin", .TopCaption = "&Project Data Admin", .LeftCaption = "Project Data Admin"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "ProjectComplexityValue_List", .TopCaption = "Complexity T&hresholds", .LeftCaption = "Complexity Thresholds"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "ExtensionType_List", .TopCaption = "E&xtension Types", .LeftCaption = "Extension Types"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "ServiceLine_List", .TopCaption = "In Hous&e KPI", .LeftCaption = "In House KPI"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "ServiceLineRole_List", .TopCaption = "In &Role KPI", .LeftCaption = "In Role KPI"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "ProjectType_List", .TopCaption = "Pro&ject Types", .LeftCaption = "Project Types"})
         If IsMenuItemVisible(securityGroup:="QA Descriptions") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "QualityDesc_List", .TopCaption = "QA Expectations", .LeftCaption = "QA Expectations"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "TaxAuthority_List", .TopCaption = "&Tax Authorities", .LeftCaption = "Tax Authorities"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "WorkflowAction_List", .TopCaption = "Wor&kflow Actions", .LeftCaption = "Workflow Actions"})
         If IsMenuItemVisible(securityGroup:="Project Data Admin") Then tempMenu("DataAdmin").MenuSubSections("ProjectDataAdmin").AddMenuOption(New MenuOption With {.Name = "WorkflowStatus_List", .TopCaption = "&Workflow Status", .LeftCaption = "Workflow Status"})

         ' The Error Log, Event Log and Remote Servers options need "System". The TDO Change Log
         ' reuses the "TDO Submissions" group from the Main section, so anyone who sees TDO
         ' Submissions also sees its change log.
         tempMenu("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "AuditTrail", .TopCaption = "&Audit Trail", .LeftCaption = "Audit Trail"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "ErrorLog_List", .TopCaption = "Error &Log", .LeftCaption = "Error Log"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "EventLog_List", .TopCaption = "&Event Log", .LeftCaption = "Event Log"})
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "RemoteServer_List", .TopCaption = "Re&mote Servers", .LeftCaption = "Remote Servers"})
         If IsMenuItemVisible(securityGroup:="TDO Submissions") Then tempMenu("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "ChangeLog_List", .TopCaption = "TDO Ch&ange Log", .LeftCaption = "TDO Change Log"})

         ' Holds user, timesheet, leave and team-member screens, each with its own group, plus a
         ' Security subsection.
         tempMenu.Add(New MenuSection With {.Name = "TelrarelUsers", .TopCaption = "Telrarel Users", .LeftCaption = "Telrarel Users", .ShortCutKeyMapping = System.Windows.Forms.Keys.U, .ShortCutKeyModifier = Keys.Alt})
         tempMenu("TelrarelUsers").AddSubSection(New MenuSubSection With {.Name = "Users", .TopCaption = "&Users", .LeftCaption = "Users"})
         If IsMenuItemVisible(securityGroup:="User Admin") Then tempMenu("TelrarelUsers").MenuSubSections("Users").AddMenuOption(New MenuOption With {.Name = "DBUser_List", .TopCaption = "&Users", .LeftCaption = "Users"})
         If IsMenuItemVisible(securityGroup:="Timesheets") Then tempMenu("TelrarelUsers").MenuSubSections("Users").AddMenuOption(New MenuOption With {.Name = "Timesheet_List", .TopCaption = "Ti&mesheets", .LeftCaption = "Timesheets"})
         If IsMenuItemVisible(securityGroup:="Team Leave") Then tempMenu("TelrarelUsers").MenuSubSections("Users").AddMenuOption(New MenuOption With {.Name = "TeamLeave_List", .TopCaption = "Team Lea&ve", .LeftCaption = "Team Leave"})
         If IsMenuItemVisible(securityGroup:="Client Team Members") Then tempMenu("TelrarelUsers").MenuSubSections("Users").AddMenuOption(New MenuOption With {.Name = "Client_TeamMember_Details", .TopCaption = "Clien&t Team Members", .LeftCaption = "Client Team Members"})
         If IsMenuItemVisible(securityGroup:="User Team Members") Then tempMenu("TelrarelUsers").MenuSubSections("Users").AddMenuOption(New MenuOption With {.Name = "DBUser_TeamMember_Details", .TopCaption = "Use&r Team Members", .LeftCaption = "User Team Members"})

         ' Both role options need "Admin". A user without it sees the Security heading with
         ' nothing beneath it.
         tempMenu("TelrarelUsers").AddSubSection(New MenuSubSection With {.Name = "Security", .TopCaption = "Securit&y", .LeftCaption = "Security"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("TelrarelUsers").MenuSubSections("Security").AddMenuOption(New MenuOption With {.Name = "DBUserRole_List", .TopCaption = "Use&r Rights Roles", .LeftCaption = "User Rights Roles"})
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("TelrarelUsers").MenuSubSections("Security").AddMenuOption(New MenuOption With {.Name = "DBUserRoleSecurity_List", .TopCaption = "R&ole Permissions", .LeftCaption = "Role Permissions"})

         ' Sets IsExcludeLeftMenu and gives no LeftCaption, so Tools is meant for the top menu
         ' only. Its Alt+T shortcut follows the same pattern as the other sections.
         tempMenu.Add(New MenuSection With {.Name = "Tools", .TopCaption = "Tools", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.T, .ShortCutKeyModifier = Keys.Alt})
         ' Is added with no security check, so every user gets Change Password. It sits directly
         ' under the Tools section rather than in a subsection.
         tempMenu("Tools").AddMenuOption(New MenuOption With {.Name = "ChangePassword", .TopCaption = "Change &Password", .IsExcludeLeftMenu = True})
         tempMenu("Tools").AddSubSection(New MenuSubSection With {.Name = "Cache", .TopCaption = "&Cache", .LeftCaption = "Cache", .IsExcludeLeftMenu = True})
         tempMenu("Tools").AddSubSection(New MenuSubSection With {.Name = "DataProcessing", .TopCaption = "&Data Processing", .LeftCaption = "Data Processing", .IsExcludeLeftMenu = True})
         ' These two options are attached straight to the Tools section, as Change Password is.
         ' They are gated on "Admin" and "Universal Full Access" respectively.
         If IsMenuItemVisible(securityGroup:="Admin") Then tempMenu("Tools").AddMenuOption(New MenuOption With {.Name = "Config_Editor", .TopCaption = "T&otal Tax Options", .LeftCaption = "Total Tax Options"})
         If IsMenuItemVisible(securityGroup:="Universal Full Access") Then tempMenu("Tools").AddMenuOption(New MenuOption With {.Name = "DBUser_Options_Editor", .TopCaption = "Use&r Options", .LeftCaption = "User Options"})
         ' Refresh Cache is unconditional and uses F5 with no modifier, unlike the Alt-letter
         ' section shortcuts. It relies on the Cache subsection added a few lines above. Moving
         ' this line before that AddSubSection would break the lookup.
         tempMenu("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption With {.Name = "RefreshCache", .TopCaption = "Refresh Cache", .ShortCutKeyMapping = Keys.F5, .IsExcludeLeftMenu = True})
         ' Redraw Next View sits in the same Cache subsection but is shown only to holders of
         ' "System".
         If IsMenuItemVisible(securityGroup:="System") Then tempMenu("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption With {.Name = "RedrawNextView", .TopCaption = "Redraw Next View", .IsExcludeLeftMenu = True})

         ' Help is top-menu only, like Tools. Its single About option depends on "Universal Full
         ' Access", so other users see an empty Help section.
         tempMenu.Add(New MenuSection With {.Name = "Help", .TopCaption = "Help", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.H, .ShortCutKeyModifier = Keys.Alt})
         If IsMenuItemVisible(securityGroup:="Universal Full Access") Then tempMenu("Help").AddMenuOption(New MenuOption With {.Name = "About_Editor", .TopCaption = "&About", .LeftCaption = "About"})

         ' Both menus receive the same tempMenu instance, after every permission check has run, so
         ' the left and top menus reflect one consistent evaluation. Permission changes made after
         ' this call are not picked up unless CreateMenus runs again.
         leftMenu.Create(tempMenu)
         topMenu.Create(tempMenu)

      End Sub


      ''' <summary>
      ''' Returns False when the current user's permission for securityGroup is AccessDenied, or
      ''' when a supplied list of denied app instances contains the running instance. Any other
      ''' permission type counts as visible. With the optional list left as Nothing, only the
      ''' permission check applies.
      ''' </summary>
      Private Shared Function IsMenuItemVisible(securityGroup As String, Optional accessDeniedAppInstances As IEnumerable(Of DBAppInstance) = Nothing) As Boolean

         ' Only the AccessDenied value hides an item. For example, a group resolving to any other
         ' PermissionType still returns True here, so read-only or partial access shows the menu
         ' option.
         If WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroup, False) = PermissionType.AccessDenied Then Return False
         ' Nothing and an empty list both let the method fall through. For example, passing a list
         ' that holds RENNONOR.AppInstance hides the option even for a user whose permission check
         ' passed.
         If Not accessDeniedAppInstances Is Nothing AndAlso accessDeniedAppInstances.Contains(RENNONOR.AppInstance) Then Return False

         ' Is reached only after both checks pass, so visibility is the default and denial must be
         ' stated explicitly.
         Return True

      End Function

   End Class
End Namespace
