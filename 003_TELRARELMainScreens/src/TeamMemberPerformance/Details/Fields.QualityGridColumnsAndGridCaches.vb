' Holds the column handles for two quality grids and a cached-data check for five other grids. The
' two structures expose only shared GridColumn properties, so every reference to a column reads
' one process-wide slot, not a per-instance copy. Each of the five modules follows the same
' pattern: it keeps one shared CacheItem, and its IsValid checks that item against its own
' data-layer list. When the item is missing from that list or has expired, IsValid clears it and
' returns False.
Imports TELRAREL.Common.Types
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace TeamMemberPerformance.Details

Partial Public Class Fields

#Region " Private Classes "

    ''' <summary>
    ''' Every member is Shared, so an instance of this structure carries no data, and all code sees
    ''' the same column objects.
    ''' </summary>
    Friend Structure ProjectQuality_ByTeamMemberRoleGrid_Columns

        ''' <summary>
        ''' These six status columns sit in front of the data columns and have the same names in
        ''' both structures.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property TeamMemberUID As GridColumn
        Public Shared Property TeamRoleID As GridColumn
        Public Shared Property TeamMemberUserDisplayName As GridColumn
        Public Shared Property TeamRoleName As GridColumn
        Public Shared Property JobTitleName As GridColumn
        Public Shared Property JobTitleGroupName As GridColumn
        Public Shared Property ParentUserGroupName As GridColumn
        Public Shared Property LocationName As GridColumn

        ''' <summary>
        ''' Separator columns are separate properties, each named with its own number, so each one
        ''' keeps its own place between the column groups.
        ''' </summary>
        Public Shared Property PostSeparator119244 As GridColumn

        Public Shared Property TotalRatingCount As GridColumn

        Public Shared Property PostSeparator119248 As GridColumn

        Public Shared Property AverageQualityRating As GridColumn
        Public Shared Property PostSeparator119247 As GridColumn
        Public Shared Property AverageWorkQualityRating As GridColumn

        Public Shared Property AveragePaperQualityRating As GridColumn
        Public Shared Property AverageCommsQualityRating As GridColumn

        Public Shared Property PostSeparator119229 As GridColumn

        Public Shared Property AveragePeerGroupQualityRating As GridColumn
        Public Shared Property PostSeparator119246 As GridColumn
        Public Shared Property AveragePeerGroupWorkQualityRating As GridColumn
        Public Shared Property AveragePeerGroupPaperQualityRating As GridColumn
        Public Shared Property AveragePeerGroupCommsQualityRating As GridColumn

        ''' <summary>
        ''' The last column in this grid is a button column rather than a data column.
        ''' </summary>
        Public Shared Property EditTeamMemberPerformanceButton As GridColumn

    End Structure

    ''' <summary>
    ''' Same shared-column pattern as the structure above, for the per-project report grid.
    ''' </summary>
    Friend Structure ProjectQuality_ReportGrid_Columns

        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' ProjectQualityID, TeamMemberUID and TeamRoleID are kept as columns alongside the display
        ''' columns.
        ''' </summary>
        Public Shared Property ProjectQualityID As GridColumn
        Public Shared Property TeamMemberUID As GridColumn
        Public Shared Property TeamRoleID As GridColumn
        Public Shared Property ProjectFullName As GridColumn
        Public Shared Property ProjectCompletedDate As GridColumn

        Public Shared Property PostSeparator119264 As GridColumn

        Public Shared Property TeamRoleName As GridColumn

        Public Shared Property PostSeparator119257 As GridColumn

        Public Shared Property AverageQualityRating As GridColumn

        Public Shared Property PostSeparator119272 As GridColumn

        Public Shared Property WorkQualityRating As GridColumn
        Public Shared Property PaperQualityRating As GridColumn
        Public Shared Property CommsQualityRating As GridColumn

        Public Shared Property ShortAssessmentNotes As GridColumn

        Public Shared Property PostSeparator119253 As GridColumn

        Public Shared Property AssessmentNotes As GridColumn
        Public Shared Property CompletedUserDisplayName As GridColumn


    End Structure


#End Region


End Class

''' <summary>
''' Module members are implicitly Shared, so this CacheItem is one slot for the whole process,
''' shared by every caller.
''' </summary>
Module ProjectEfficiency_ByTeamMemberGrid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' IsValid is not a pure query: on any failure after the null check it also sets CacheItem to
    ''' Nothing. Later calls then return False at the first check.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' This check must come first, because the next steps read CacheItem.CacheItemID and
        ' CacheItem.ExpiryDateTime.
        If CacheItem Is Nothing Then
            Return False
        End If

        ' The data-layer list is asked whether it still holds this ID. If it does not, the local
        ' item is dropped even though it has not expired.
        If Not RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheExists(CacheItem.CacheItemID) Then
            CacheItem = Nothing
            Return False
        End If

        ' The comparison uses <=, so an item is stale at its exact expiry instant. For example,
        ' with ExpiryDateTime of 10:00:00 and Date.Now of 10:00:00, IsValid returns False.
        If CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same check as above, against TimesheetKPI_SummaryList.
''' </summary>
Module TimesheetKPI_SummaryGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheExists(CacheItem.CacheItemID) Then
            CacheItem = Nothing
            Return False
        End If

        If CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same check, against ProjectEfficiency_TeamMemberPerformanceList.
''' </summary>
Module ProjectEfficiencyGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheExists(CacheItem.CacheItemID) Then
            CacheItem = Nothing
            Return False
        End If

        If CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same check, against Project_DIRKPIPerformanceByTeamMemberSummaryList.
''' </summary>
Module Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheExists(CacheItem.CacheItemID) Then
            CacheItem = Nothing
            Return False
        End If

        If CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same check, against ProjectQuality_ByTeamMemberList.
''' </summary>
Module ProjectQuality_ByTeamMemberGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheExists(CacheItem.CacheItemID) Then
            CacheItem = Nothing
            Return False
        End If

        If CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

End Namespace
