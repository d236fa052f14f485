Namespace DAL.Constants
''' <summary>
''' Names under which some silos pass procedure IDs (the DBProcData values) to GetQueryTimeout,
''' GetCacheExpiryMins, GetMaxRows and DBWebCacheExpiry.Save.
''' </summary>
Public Enum StoredProcedureTypes
    usp_GetTaxReturn_Household = 16874
    usp_SaveTaxReturn_Household = 16878
End Enum
Public Enum TableID
    ChangeLog_ReportList = 17130
    ClientExtensionType = 17924
    ClientExtensionType_Delete = 17921
    ClientExtensionType_Save = 17928
End Enum
End Namespace
Namespace DAL
''' <summary>
''' Procedure IDs under a name one silo uses (see Constants.ProcIDAliases.vb).
''' </summary>
Public Enum ProcID
    usp_GetTaxPayment_IRSSimpleList = 19019
End Enum
End Namespace
Namespace DAL
''' <summary>
''' Procedure IDs under a name one silo uses (see Constants.ProcIDAliases.vb).
''' </summary>
Public Enum StoredProcedures
    usp_GetTaxSelfEmploymentVehicle_CodeGen = 19992
End Enum
End Namespace
Namespace DAL.Framework
''' <summary>
''' Procedure IDs under a name one silo uses (see Constants.ProcIDAliases.vb).
''' </summary>
Public Enum CacheNames
    TaxReturn_QuestionScreenCount = 18983
End Enum
End Namespace
Namespace DAL.Framework
''' <summary>
''' Procedure IDs under a name one silo uses (see Constants.ProcIDAliases.vb).
''' </summary>
Public Enum Procs
    usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList = 19960
End Enum
End Namespace
Namespace DAL.Framework
''' <summary>
''' Procedure IDs under a name one silo uses (see Constants.ProcIDAliases.vb).
''' </summary>
Public Enum StoredProcedure
    usp_GetTaxType = 16973
End Enum
End Namespace
