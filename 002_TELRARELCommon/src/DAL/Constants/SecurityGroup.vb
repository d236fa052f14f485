' Defines the fixed names of security groups as string constants, one per group, with no logic or
' state. Each value is the constant's name in title case with spaces for underscores, keeping
' upper-case abbreviations: PROJECT_QA holds "Project QA" and MY_PERFORMANCE_DIR holds "My
' Performance DIR". Because these are Const values, the compiler copies them into every assembly
' that uses them, so changing a value means rebuilding those callers.
Namespace DAL.Constants
''' <summary>
''' As a Module, its constants are shared and reachable without the module name wherever
''' DAL.Constants is imported. Entries are kept in alphabetical order by constant name, so new ones
''' belong in their sorted place.
''' </summary>
Public Module SecurityGroup
  ''' <summary>
  ''' "Admin" is a prefix of "Admin Read Only", so a starts-with or contains test would match both
  ''' groups; only an exact comparison tells them apart.
  ''' </summary>
  Public Const ADMIN As String = "Admin"
  Public Const ADMIN_READ_ONLY As String = "Admin Read Only"
  Public Const ALL_PROJECTS As String = "All Projects"
  Public Const CCH_CLIENT_DETAILS_EXPORT As String = "CCH Client Details Export"
  Public Const CCH_CLIENT_EXPORT_LOG As String = "CCH Client Export Log"
  Public Const CCH_EXPORT_IMPORT_INFO As String = "CCH Export Import Info"
  Public Const CCH_STATUS_RESET As String = "CCH Status Reset"
  Public Const CCH_TAX_RETURN_EXPORT_LOG As String = "CCH Tax Return Export Log"
  Public Const CCH_TAX_RETURN_IMPORT_LOG As String = "CCH Tax Return Import Log"
  Public Const CLIENT_EMAIL_ADDRESS As String = "Client Email Address"
  Public Const CLIENT_SERVICE_FEES As String = "Client Service Fees"
  Public Const CLIENT_SOCIAL_SECURITY_NUMBER As String = "Client Social Security Number"
  Public Const CLIENT_TDO_REMINDER_EMAILS As String = "Client TDO Reminder Emails"
  Public Const CLIENT_TEAM_MEMBERS As String = "Client Team Members"
  Public Const CLIENTS_BASIC_INFO As String = "Clients Basic Info"
  Public Const CLIENTS_FULL_INFO As String = "Clients Full Info"
  Public Const DAYS_IN_HOUSE_PERFORMANCE As String = "Days In House Performance"
  Public Const DAYS_IN_ROLE_BY_TEAM_MEMBER As String = "Days In Role By Team Member"
  Public Const DAYS_IN_ROLE_PERFORMANCE As String = "Days In Role Performance"
  Public Const ENGAGEMENT_LETTER_NOT_REQUIRED As String = "Engagement Letter Not Required"
  Public Const ENGAGEMENT_LETTER_READY_TO_SEND As String = "Engagement Letter Ready To Send"
  Public Const ENGAGEMENT_LETTER_SEND As String = "Engagement Letter Send"
  Public Const ENGAGEMENT_LETTERS As String = "Engagement Letters"
  Public Const EXTENSIONS As String = "Extensions"
  Public Const LEAVE_APPROVAL As String = "Leave Approval"
  Public Const LEGACY_PROJECT_CONVERSION As String = "Legacy Project Conversion"
  Public Const LEGACY_PROJECTS As String = "Legacy Projects"
  Public Const MY_PERFORMANCE As String = "My Performance"
  Public Const MY_PERFORMANCE_DIR As String = "My Performance DIR"
  Public Const PIPELINE_AND_PERFORMANCE As String = "Pipeline And Performance"
  ''' <summary>
  ''' PROJECT_ACTION_DELETE and PROJECT_DELETE hold different text, "Project Action Delete" versus
  ''' "Project Delete", so each names its own group.
  ''' </summary>
  Public Const PROJECT_ACTION_DELETE As String = "Project Action Delete"
  Public Const PROJECT_ACTION_OVERRIDE As String = "Project Action Override"
  Public Const PROJECT_ADD As String = "Project Add"
  Public Const PROJECT_COMPLEXITY As String = "Project Complexity"
  Public Const PROJECT_COPY As String = "Project Copy"
  Public Const PROJECT_DATA_ADMIN As String = "Project Data Admin"
  Public Const PROJECT_DELETE As String = "Project Delete"
  Public Const PROJECT_EFFICIENCY_HOURS As String = "Project Efficiency Hours"
  Public Const PROJECT_FILE_HOLDER_FILTER As String = "Project File Holder Filter"
  Public Const PROJECT_QA As String = "Project QA"
  Public Const PROJECT_URGENCY As String = "Project Urgency"
  Public Const PROJECTS As String = "Projects"
  Public Const PROJECTS_AT_RISK As String = "Projects At Risk"
  ''' <summary>
  ''' "QA" also begins each of the four QA_ values below, so, as with Admin, only an exact match
  ''' separates this group from them.
  ''' </summary>
  Public Const QA As String = "QA"
  Public Const QA_DESCRIPTIONS As String = "QA Descriptions"
  Public Const QA_NOT_REQUIRED As String = "QA Not Required"
  Public Const QA_REPORTING As String = "QA Reporting"
  Public Const QA_TO_DO As String = "QA To Do"
  Public Const QA_TO_DO_TEAM_MEMBER_FILTER As String = "QA To Do Team Member Filter"
  Public Const SELECT_USER_DETAILS As String = "Select User Details"
  Public Const STANDARD_FEES As String = "Standard Fees"
  Public Const SYSTEM As String = "System"
  Public Const TDO_CANCELLATION As String = "TDO Cancellation"
  Public Const TDO_DATA_ADMIN As String = "TDO Data Admin"
  Public Const TDO_MISSING_INFO_NOTES As String = "TDO Missing Info Notes"
  Public Const TDO_PREP_NOTES As String = "TDO Prep Notes"
  Public Const TDO_SUBMISSIONS As String = "TDO Submissions"
  ''' <summary>
  ''' This value keeps a lower-case "and" ("TDO Version and Captions"), while
  ''' PIPELINE_AND_PERFORMANCE uses "And", so any case-sensitive comparison against it must copy
  ''' that case.
  ''' </summary>
  Public Const TDO_VERSION_AND_CAPTIONS As String = "TDO Version and Captions"
  Public Const TEAM_LEAVE As String = "Team Leave"
  Public Const TIMESHEET_COMPLIANCE As String = "Timesheet Compliance"
  Public Const TIMESHEETS As String = "Timesheets"
  Public Const UNIVERSAL_FULL_ACCESS As String = "Universal Full Access"
  Public Const UNIVERSAL_WORKFLOW_ACTIONS As String = "Universal Workflow Actions"
  Public Const USER_ADMIN As String = "User Admin"
  Public Const USER_DATA_ADMIN As String = "User Data Admin"
  Public Const USER_LEAVE_ALLOWANCE As String = "User Leave Allowance"
  Public Const USER_TEAM_MEMBERS As String = "User Team Members"
  Public Const WEB_PUBLIC As String = "Web Public"
End Module
End Namespace
