' Holds one request for the Project_DIRKPIPerformanceList procedure together with the table loaded
' for it. The seven parameters feed SQLParameters for the database call in API.Get and also serve
' as the key that Get compares. ApplyLinq turns a stored entry into the answer for one request by
' copying its metadata and keeping only the rows that pass the request's filters.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Project_DIRKPIPerformanceList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Procedure Parameters"
    ''' <summary>
    ''' Nothing, or False for HasNoParentProject, means no restriction on that column, both when Get
    ''' matches cache entries and when ApplyLinq filters rows.
    ''' </summary>
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property OfficeID As Integer?
    Public Property WorkflowTypeID As Integer?
    Public Property HasNoParentProject As Boolean
    Public Property TeamRoleID As Integer?
    Public Property RoleKPIReportStatusID As Integer?
#End Region

#Region "Parameter List"
    ''' <summary>
    ''' Builds a new list of seven input parameters on every access, with the SQL types shown, so
    ''' each caller gets its own SqlParameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
                    Get
                        Return New List(Of SqlParameter) From {
                        ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                        ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                        ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                        ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
                        ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                        ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                        ParameterHelper.CreateParameter("RoleKPIReportStatusID", SqlDbType.Int, ParameterDirection.Input, RoleKPIReportStatusID)
                        }
    End Get
    End Property


    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim _linqParameters As New List(Of SqlParameter)
            _linqParameters.AddRange(SQLParameters)
            Return _linqParameters
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(
                     DateFrom As Date?,
       DateTo As Date?,
       OfficeID As Integer?,
       WorkflowTypeID As Integer?,
       HasNoParentProject As Boolean,
       TeamRoleID As Integer?,
       RoleKPIReportStatusID As Integer?)
        MyBase.New()

        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.OfficeID = OfficeID
        Me.WorkflowTypeID = WorkflowTypeID
        Me.HasNoParentProject = HasNoParentProject
        Me.TeamRoleID = TeamRoleID
        Me.RoleKPIReportStatusID = RoleKPIReportStatusID
    End Sub

    Public Function ApplyLinq(
        ByVal OfficeID As Integer?,
ByVal WorkflowTypeID As Integer?,
ByVal HasNoParentProject As Boolean,
ByVal TeamRoleID As Integer?,
ByVal RoleKPIReportStatusID As Integer?) As CacheItem

        ' Starts from the stored entry's values, then the five filters are replaced with the
        ' request's so the result reports what was asked for; the dates stay the entry's, which
        ' Get only reuses on an exact date match.
        Dim _cacheItem As New CacheItem(DateFrom, DateTo, Me.OfficeID, Me.WorkflowTypeID, Me.HasNoParentProject, Me.TeamRoleID, Me.RoleKPIReportStatusID)

        _cacheItem.OfficeID = OfficeID
        _cacheItem.WorkflowTypeID = WorkflowTypeID
        _cacheItem.HasNoParentProject = HasNoParentProject
        _cacheItem.TeamRoleID = TeamRoleID
        _cacheItem.RoleKPIReportStatusID = RoleKPIReportStatusID

        ' ID, expiry and, below, the procedure names and IsMaxRows are copied so the caller sees
        ' the stored entry's identity.
        _cacheItem.CacheItemID = Me.CacheItemID
        _cacheItem.CacheExpiryMins = Me.CacheExpiryMins
        _cacheItem.ExpiryDateTime = Me.ExpiryDateTime

        _cacheItem.ProcName = Me.ProcName
        _cacheItem.RootName = Me.RootName
        _cacheItem.RootDisplayName = Me.RootDisplayName

        _cacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim results As IEnumerable(Of DataRow)
            Try

                ' A filter of Nothing, or a False flag, keeps every row; otherwise the column must
                ' equal the request. Example: OfficeID 3 with TeamRoleID Nothing keeps office 3
                ' rows for all team roles, and HasNoParentProject True keeps only rows whose
                ' HASNOPARENTPROJECT is True.
                results = MasterData.AsEnumerable.Where(Function(row) (_cacheItem.OfficeID Is Nothing OrElse row.Field(Of Integer?)(Fields.OFFICEID) = _cacheItem.OfficeID) AndAlso
                                                                  (_cacheItem.WorkflowTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = _cacheItem.WorkflowTypeID) AndAlso
                                                                  (Not _cacheItem.HasNoParentProject OrElse (_cacheItem.HasNoParentProject AndAlso row.Field(Of Boolean)(Fields.HASNOPARENTPROJECT))) AndAlso
                                                                  (_cacheItem.TeamRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMROLEID) = _cacheItem.TeamRoleID) AndAlso
                                                                  (_cacheItem.RoleKPIReportStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.ROLEKPIREPORTSTATUSID) = _cacheItem.RoleKPIReportStatusID)).Select(Function(row) row)
                ' ToList forces the deferred query to run here, inside the Try, so any error
                ' reading a row is wrapped with this procedure's name rather than surfacing later.
                results = results.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Project_DIRKPIPerformanceList", ex)
            End Try

            If results IsNot Nothing AndAlso results.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so an empty result instead gets
                ' Clone, which copies the columns with no rows.
                _cacheItem.MasterData = results.CopyToDataTable
            Else
                _cacheItem.MasterData = Me.MasterData.Clone()
            End If

        Else
            ' Copy duplicates schema and rows, so the returned item never shares the stored table.
            _cacheItem.MasterData = Me.MasterData.Copy()
        End If

        Return _cacheItem

    End Function

End Class
End Namespace
