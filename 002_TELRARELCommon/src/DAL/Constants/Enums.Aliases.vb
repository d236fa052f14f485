Namespace DAL.Constants

  ''' <summary>
  ''' The other names under which silos pass ids: procedure ids (the DBProcData values), change log
  ''' actions (the ChangeLogType values: 1 added, 2 modified, 3 deleted), change log keys (the
  ''' DBChangeLogKey values) and the role-security id 561 that the sibling silos pass.
  ''' </summary>
  Partial Public Module Enums

#Region "Procedure ids"
    ''' <summary>
    ''' Each member takes its value from the matching DBProcData constant at compile time. A member
    ''' cast to Integer or to DBProcData therefore gives the same procedure id, and renumbering
    ''' DBProcData carries through here without editing this enum.
    ''' </summary>
    Public Enum DBQuery
      DeleteTaxEmployment = DBProcData.usp_DeleteTaxEmployment
      GetTaxEmployment = DBProcData.usp_GetTaxEmployment
      SaveTaxEmployment = DBProcData.usp_SaveTaxEmployment
    End Enum

    ''' <summary>
    ''' The alias names here and in the enums below need not match the procedure they hold.
    ''' Searching for a procedure by name finds these members only through the DBProcData reference
    ''' on the right.
    ''' </summary>
    Public Enum DBWebCacheProcsEL
      TaxReturn_Copy = DBProcData.usp_ProcessTaxReturn_Copy
      TaxReturn_CopyFromList = DBProcData.usp_GetTaxReturn_CopyFromList
    End Enum

    Public Enum DataItem
      SaveTaxReturn_QualifiedHealthPlan = DBProcData.usp_SaveTaxReturn_QualifiedHealthPlan
      TaxReturn_QualifiedHealthPlan = DBProcData.usp_GetTaxReturn_QualifiedHealthPlan
    End Enum

    Public Enum ObjectID
      ProcObject_CCHTaxReturnImportLog_Failure = DBProcData.usp_ProcessCCHTaxReturnImportLog_Failure
      ProcObject_CCHTaxReturnImportLog_IsSuppressed = DBProcData.usp_GetCCHTaxReturnImportLog_IsSuppressed
      ProcObject_CCHTaxReturnImportLog_HasTaxReturn = DBProcData.usp_GetCCHTaxReturnImportLog_HasTaxReturn
    End Enum

    ''' <summary>
    ''' Get and Save ids sit side by side in one alias, so a silo picks the read or write procedure
    ''' by member name alone.
    ''' </summary>
    Public Enum ProcLogID
      TaxReturn_USStudentLoan_Get = DBProcData.usp_GetTaxReturn_USStudentLoan
      TaxReturn_USStudentLoan_Save = DBProcData.usp_SaveTaxReturn_USStudentLoan
      TaxReturn_USTaxPaid_Get = DBProcData.usp_GetTaxReturn_USTaxPaid
      TaxReturn_USTaxPaid_Save = DBProcData.usp_SaveTaxReturn_USTaxPaid
    End Enum

    ''' <summary>
    ''' Procs, StoredProc and StoredProcedure keep the usp_ names, so a member's ToString gives the
    ''' same text as the DBProcData member it mirrors.
    ''' </summary>
    Public Enum Procs
      usp_DeleteExtensionType = DBProcData.usp_DeleteExtensionType
      usp_GetExtensionType = DBProcData.usp_GetExtensionType
      usp_SaveExtensionType = DBProcData.usp_SaveExtensionType
    End Enum

    Public Enum StoredProc
      usp_DeleteTeamHoliday = DBProcData.usp_DeleteTeamHoliday
      usp_GetTeamHoliday = DBProcData.usp_GetTeamHoliday
      usp_SaveTeamHoliday = DBProcData.usp_SaveTeamHoliday
    End Enum

    Public Enum StoredProcedure
      usp_DeleteClientPrice = DBProcData.usp_DeleteClientPrice
      usp_GetClientPrice = DBProcData.usp_GetClientPrice
      usp_SaveClientPrice = DBProcData.usp_SaveClientPrice
    End Enum

    Public Enum StoredProcs
      DeleteTaxCapitalGain = DBProcData.usp_DeleteTaxCapitalGain
      GetTaxCapitalGain = DBProcData.usp_GetTaxCapitalGain
      SaveTaxCapitalGain = DBProcData.usp_SaveTaxCapitalGain
    End Enum

    Public Enum ProcID
      usp_GetTaxReturn_ResidentialAddress = DBProcData.usp_GetTaxReturn_ResidentialAddress
      usp_SaveTaxReturn_ResidentialAddress = DBProcData.usp_SaveTaxReturn_ResidentialAddress
    End Enum

    ''' <summary>
    ''' MEDIUM carries the DBProcData value of usp_ProcessExchangeRate_Commit, and code reading it
    ''' gets that number.
    ''' </summary>
    Public Enum SqlCommandTimeout
      MEDIUM = DBProcData.usp_ProcessExchangeRate_Commit
    End Enum

#End Region

#Region "Change log actions"
    ''' <summary>
    ''' Insert and Create share the value of ChangeLogType.A, so either one passes the same action
    ''' id. ToString or Enum.GetName on that value may return either name, so compare these by
    ''' value, not by name.
    ''' </summary>
    Public Enum ChangeType
      Insert = ChangeLogType.A
      Create = ChangeLogType.A
      Update = ChangeLogType.M
    End Enum

    ''' <summary>
    ''' ChangeLogActions and ActionType are the only action aliases with a delete member; the others
    ''' map just add and modify.
    ''' </summary>
    Public Enum ChangeLogActions
      Add = ChangeLogType.A
      Update = ChangeLogType.M
      Delete = ChangeLogType.D
    End Enum

    Public Enum ActionType
      Insert = ChangeLogType.A
      Update = ChangeLogType.M
      Delete = ChangeLogType.D
    End Enum

    ''' <summary>
    ''' Action, SaveMode, SaveType and RecordAction hold only the add and modify values, so a delete
    ''' cannot be expressed through them.
    ''' </summary>
    Public Enum Action
      ADD = ChangeLogType.A
      EDIT = ChangeLogType.M
    End Enum

    Public Enum SaveMode
      INSERT = ChangeLogType.A
      UPDATE = ChangeLogType.M
    End Enum

    Public Enum SaveType
      NewItem = ChangeLogType.A
      Update = ChangeLogType.M
    End Enum

    Public Enum RecordAction
      Create = ChangeLogType.A
      Edit = ChangeLogType.M
    End Enum

#End Region

#Region "Change log keys"
    ''' <summary>
    ''' Each change log key alias has one member whose value comes from DBChangeLogKey. The
    ''' DBChangeLogKey member on the right, not the alias name, decides which key is logged.
    ''' </summary>
    Public Enum ChangeLogItem
      TaxReturn_QualifiedHealthPlan = DBChangeLogKey.TaxReturn_QualifiedHealthPlan
    End Enum

    Public Enum SilosWithChangeLog
      TaxSelfEmployment_US = DBChangeLogKey.TaxSelfEmployment_US
    End Enum

    Public Enum DBTable
      TAXCAPITALGAIN = DBChangeLogKey.TaxCapitalGain
    End Enum

    Public Enum WinScreen
      TAXRETURN_DEPENDENT = DBChangeLogKey.TaxReturn_Dependent
    End Enum

    Public Enum WinScreens
      TaxReturnYN = DBChangeLogKey.TaxReturn_USRetirement
    End Enum

    Public Enum RootObjectType
      ReturnBenefit = DBChangeLogKey.TaxUnemploymentBenefit
    End Enum

    Public Enum DataEntryForm
      ClientPriceDefinition = DBChangeLogKey.ClientPrice
    End Enum

    Public Enum RootForeignKeyEnum
      TAXRETURNID = DBChangeLogKey.TaxReturn_NonUSTaxPaid
    End Enum

#End Region

#Region "Role security"
    ''' <summary>
    ''' All three role-security aliases give the same number, so these members are interchangeable
    ''' once cast to Integer.
    ''' </summary>
    Public Enum DBEntity
      TaxReturn_Start = 561
    End Enum

    Public Enum RoleSecurityTable
      TAXCAPITALGAIN = 561
    End Enum

    ''' <summary>
    ''' Module is a reserved word in Visual Basic, so this enum name must be bracketed wherever it
    ''' is written unqualified.
    ''' </summary>
    Public Enum [Module]
      TaxReturnStateFilingIdentity = 561
    End Enum

#End Region

  End Module
End Namespace
