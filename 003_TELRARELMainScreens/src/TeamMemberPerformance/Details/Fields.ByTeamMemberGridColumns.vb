' Holds grid column handles for two team-member summary grids, one on KPI performance bands and
' one on quality ratings, as shared properties on structures nested in the Fields class. Neither
' structure holds instance data, so each acts only as a named container reached by structure and
' property name. Every property is a shared auto-property with no initializer, so it reads as
' Nothing until some code assigns a GridColumn to it. Because the values are shared, one
' assignment is seen by every user of the structure in the process.
Namespace TeamMemberPerformance.Details
Partial Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields




  ''' <summary>
  ''' Columns for the KPI summary grid: six status and error columns, then member identity columns,
  ''' then two sets of four percentage bands, the member's own figures and the peer-group figures,
  ''' each set led by a separator column.
  ''' </summary>
  Friend Structure Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns
    ''' <summary>
    ''' COLUMN_ISVALID through COLUMN_ERRORTEXT recur with the same names in the other structure,
    ''' but each structure has its own shared storage, so setting one does not set the other.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamMemberUID() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamMemberUserDiplayName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamRoleName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator115529() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property WithinKPIByLargeMarginPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property MetKPIPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExceededKPIBySmallMarginPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExceededKPIByLargeMarginPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator115521() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property WithinKPIByLargeMarginPeerGroupPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property MetKPIPeerGroupPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExceededKPIBySmallMarginPeerGroupPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExceededKPIByLargeMarginPeerGroupPercent() As RalnoRo.WinForms.Controls.Grids.GridColumn

  End Structure


  ''' <summary>
  ''' Columns for the quality grid: the same six status and error columns, member identity and
  ''' placement columns, then separator-led groups for rating count, overall average, the three part
  ''' averages, the peer-group overall average and the three peer-group part averages.
  ''' </summary>
  Friend Structure ProjectQuality_ByTeamMemberGrid_Columns
    Public Shared Property COLUMN_ISVALID() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamMemberUID() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamMemberUserDisplayName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property JobTitleName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property JobTitleGroupName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ParentUserGroupName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property LocationName() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator119224() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TotalRatingCount() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator119228() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AverageQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator119227() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AveragePaperQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AverageWorkQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AverageCommsQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator119211() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AveragePeerGroupQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator119226() As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The peer-group part averages list work before paper, the reverse of the member's own part
    ''' averages, so code that pairs columns by position instead of by name would match them
    ''' differently.
    ''' </summary>
    Public Shared Property AveragePeerGroupWorkQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AveragePeerGroupPaperQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AveragePeerGroupCommsQualityRating() As RalnoRo.WinForms.Controls.Grids.GridColumn

  End Structure


End Class
End Namespace
