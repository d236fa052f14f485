' Carries the values another screen passes when it opens this pipeline performance screen, exposed
' through ISpawnParameters. Each setter stores its value and raises HasSpawnCallValue when the
' value is present, or True for the Boolean ones. Most setters also raise
' HasVisibleFilterSpawnCallValue. No setter ever lowers either flag, so whoever consumes the
' values must clear them.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Interfaces

Namespace Project_PipelinePerformance.Details
Public Class SpawnParameters
   Implements ISpawnParameters

   'Needed so code knows that this is actually populated. Needs reset to False after use.
   Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
   ''' <summary>
   ''' Raised by HasNoParentProject, the two ID properties and ReportDate. The two tab selectors do
   ''' not raise it, so choosing a tab marks a spawn call without implying a visible filter value.
   ''' </summary>
   Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    'Normal parameters start, the below normal props aren't required but are here to help with autocomplete when you set SpawnParams
    Private _HasNoParentProject As Boolean? = False
    Public Property HasNoParentProject As Boolean?
       Get
          Return _HasNoParentProject
       End Get
       Set(value As Boolean?)
          _HasNoParentProject = value
          ' Setting False or Nothing stores that value but leaves both flags as they were; only
          ' True raises them.
          If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
          If value.HasValue AndAlso value.Value Then HasVisibleFilterSpawnCallValue = True
       End Set
    End Property

    Private _IsProject_PipelinePerformanceByTeamRoleTab As Boolean? = False
    Public Property IsProject_PipelinePerformanceByTeamRoleTab As Boolean?
       Get
          Return _IsProject_PipelinePerformanceByTeamRoleTab
       End Get
       Set(value As Boolean?)
          _IsProject_PipelinePerformanceByTeamRoleTab = value
          ' Raises HasSpawnCallValue alone, leaving HasVisibleFilterSpawnCallValue untouched.
          If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
       End Set
    End Property

    Private _IsProject_PipelinePerformanceTab As Boolean? = False
    Public Property IsProject_PipelinePerformanceTab As Boolean?
       Get
          Return _IsProject_PipelinePerformanceTab
       End Get
       Set(value As Boolean?)
          _IsProject_PipelinePerformanceTab = value
          If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
       End Set
    End Property

   Private _Project_PipelinePerformance_InHouseKPIStatusID As Integer?
   Public Property Project_PipelinePerformance_InHouseKPIStatusID As Integer?
      Get
         Return _Project_PipelinePerformance_InHouseKPIStatusID
      End Get
      Set(value As Integer?)
         _Project_PipelinePerformance_InHouseKPIStatusID = value
         ' Only HasValue is tested, so 0 counts. For example, setting 0 raises both flags, while
         ' setting Nothing clears the stored ID but not the flags.
         If value.HasValue Then HasSpawnCallValue = True
         If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

   Private _Project_PipelinePerformanceByTeamRole_TeamRoleID As Integer?
   Public Property Project_PipelinePerformanceByTeamRole_TeamRoleID As Integer?
      Get
         Return _Project_PipelinePerformanceByTeamRole_TeamRoleID
      End Get
      Set(value As Integer?)
         _Project_PipelinePerformanceByTeamRole_TeamRoleID = value
         If value.HasValue Then HasSpawnCallValue = True
         If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

   Private _ReportDate As Date?
   Public Property ReportDate As Date?
      Get
         Return _ReportDate
      End Get
      Set(value As Date?)
         _ReportDate = value
         ' Any date, even a default one, raises both flags.
         If value.HasValue Then HasSpawnCallValue = True
         If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
   End Property

End Class
End Namespace
