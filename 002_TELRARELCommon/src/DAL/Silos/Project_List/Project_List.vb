' Keeps the filter settings for a cached project list and narrows its stored rows in memory. A
' CacheItem holds up to fifteen filter values. SQLParameters turns them into stored-procedure
' input parameters. ApplyLinq instead builds a new CacheItem and filters the inherited MasterData
' table row by row, matching column names from the Fields module. The new item takes the cache
' metadata and the untouched filters from the source item, so it can stand in for a fresh query
' result without another database call.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_List

''' <summary>
''' Project-list cache entry; MasterData, cache timing and proc metadata come from the Framework
''' base class.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Each nullable Integer filter uses Nothing for "no restriction"; a value restricts the
    ''' matching column to that exact number.
    ''' </summary>
    Public Property AssignedToUID As Integer?
    Public Property ClientID As Integer?
    Public Property FilterTaxYear As Integer?
    Public Property OfficeID As Integer?
    Public Property ProjectComplexityID As Integer?
    Public Property ProjectTypeID As Integer?
    Public Property TaxAuthorityID As Integer?
    Public Property AdminUID As Integer?
    Public Property TaxContactUID As Integer?
    Public Property FilterWorkflowStatusID As Integer?
    Public Property ProjectStatusID As Integer?
    ''' <summary>
    ''' Unlike the other filters this is a plain Boolean, so False is the "no restriction" value and
    ''' True keeps only rows flagged in HASNOPARENTPROJECT.
    ''' </summary>
    Public Property HasNoParentProject As Boolean
    Public Property TeamMemberUID As Integer?
    Public Property CompletedDateFrom As Date?
    Public Property CompletedDateTo As Date?

    ''' <summary>
    ''' Builds a new list of fifteen input parameters on every read, one per filter, named after the
    ''' properties and typed Int, Bit or Date; an unset nullable is handed to
    ''' ParameterHelper.CreateParameter as Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("AssignedToUID", SqlDbType.Int, ParameterDirection.Input, AssignedToUID),
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                ParameterHelper.CreateParameter("FilterTaxYear", SqlDbType.Int, ParameterDirection.Input, FilterTaxYear),
                ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID),
                ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
                ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID),
                ParameterHelper.CreateParameter("AdminUID", SqlDbType.Int, ParameterDirection.Input, AdminUID),
                ParameterHelper.CreateParameter("TaxContactUID", SqlDbType.Int, ParameterDirection.Input, TaxContactUID),
                ParameterHelper.CreateParameter("FilterWorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, FilterWorkflowStatusID),
                ParameterHelper.CreateParameter("ProjectStatusID", SqlDbType.Int, ParameterDirection.Input, ProjectStatusID),
                ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                ParameterHelper.CreateParameter("CompletedDateFrom", SqlDbType.Date, ParameterDirection.Input, CompletedDateFrom),
                ParameterHelper.CreateParameter("CompletedDateTo", SqlDbType.Date, ParameterDirection.Input, CompletedDateTo)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters, so a caller can change
    ''' it without touching SQLParameters; each read also builds new parameter objects.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim res As New List(Of SqlParameter)
			res.AddRange(SQLParameters)
			Return res
        End Get
    End Property

	''' <summary>
	''' Leaves every nullable filter as Nothing and HasNoParentProject as False, which means no
	''' filtering.
	''' </summary>
	Sub New()

    End Sub

    ''' <summary>
    ''' Copies every filter value as given, with no checks; ApplyLinq relies on this to carry over
    ''' the filters it does not take as arguments.
    ''' </summary>
    Sub New(ByVal AssignedToUID As Integer?, ByVal ClientID As Integer?, ByVal FilterTaxYear As Integer?, ByVal OfficeID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal TaxAuthorityID As Integer?, ByVal AdminUID As Integer?, ByVal TaxContactUID As Integer?, ByVal FilterWorkflowStatusID As Integer?, ByVal ProjectStatusID As Integer?, ByVal HasNoParentProject As Boolean, ByVal TeamMemberUID As Integer?, ByVal CompletedDateFrom As Date?, ByVal CompletedDateTo As Date?)
        Me.AssignedToUID = AssignedToUID
        Me.ClientID = ClientID
        Me.FilterTaxYear = FilterTaxYear
        Me.OfficeID = OfficeID
        Me.ProjectComplexityID = ProjectComplexityID
        Me.ProjectTypeID = ProjectTypeID
        Me.TaxAuthorityID = TaxAuthorityID
        Me.AdminUID = AdminUID
        Me.TaxContactUID = TaxContactUID
        Me.FilterWorkflowStatusID = FilterWorkflowStatusID
        Me.ProjectStatusID = ProjectStatusID
        Me.HasNoParentProject = HasNoParentProject
        Me.TeamMemberUID = TeamMemberUID
        Me.CompletedDateFrom = CompletedDateFrom
        Me.CompletedDateTo = CompletedDateTo
    End Sub

    ''' <summary>
    ''' Returns a new item and leaves this one unchanged. The ten arguments replace this item's
    ''' values, so passing Nothing clears a filter this item had. Example: this item has ClientID 5
    ''' and TeamMemberUID 3. ApplyLinq is called with ClientID 7, the other values Nothing and
    ''' HasNoParentProject False. The result has ClientID 7 and TeamMemberUID 3, and it holds only
    ''' the MasterData rows whose CLIENTID is 7.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssignedToUID As Integer?, ByVal ClientID As Integer?, ByVal OfficeID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal ProjectTypeID As Integer?, ByVal TaxAuthorityID As Integer?, ByVal AdminUID As Integer?, ByVal TaxContactUID As Integer?, ByVal ProjectStatusID As Integer?, ByVal HasNoParentProject As Boolean) As CacheItem
        ' The constructor first copies all fifteen filters from this item. The initializer then
        ' overwrites ten of them with the arguments. FilterTaxYear, FilterWorkflowStatusID,
        ' TeamMemberUID and the completed-date range are kept from this item and play no part in
        ' the in-memory filter. The cache metadata is copied too, so the result expires and
        ' reports like its source.
        Dim res As New CacheItem(Me.AssignedToUID, Me.ClientID, FilterTaxYear, Me.OfficeID, Me.ProjectComplexityID, Me.ProjectTypeID, Me.TaxAuthorityID, Me.AdminUID, Me.TaxContactUID, FilterWorkflowStatusID, Me.ProjectStatusID, Me.HasNoParentProject, TeamMemberUID, CompletedDateFrom, CompletedDateTo) With {
            .AssignedToUID = AssignedToUID,
            .ClientID = ClientID,
            .OfficeID = OfficeID,
            .ProjectComplexityID = ProjectComplexityID,
            .ProjectTypeID = ProjectTypeID,
            .TaxAuthorityID = TaxAuthorityID,
            .AdminUID = AdminUID,
            .TaxContactUID = TaxContactUID,
            .ProjectStatusID = ProjectStatusID,
            .HasNoParentProject = HasNoParentProject,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }
        ' When this holds, the rows are filtered; otherwise the result gets a full copy of
        ' MasterData.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filtered As IEnumerable(Of DataRow)
            Try
                ' The conditions are joined with AndAlso, so a row must pass every set filter. An
                ' unset filter gives True and lets the row through. For a set filter, a null
                ' column value makes the comparison Nothing, which the Where clause treats as not
                ' matching. HASNOPARENTPROJECT is read with Field(Of Boolean), which throws on a
                ' null cell; that only happens when the filter is True.
                filtered = From row In MasterData
                               Where If(res.AssignedToUID.HasValue, res.AssignedToUID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSIGNEDTOUID) = res.AssignedToUID, True) AndAlso
                                     If(res.ClientID.HasValue, res.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = res.ClientID, True) AndAlso
                                     If(res.OfficeID.HasValue, res.OfficeID.HasValue AndAlso row.Field(Of Integer?)(Fields.OFFICEID) = res.OfficeID, True) AndAlso
                                     If(res.ProjectComplexityID.HasValue, res.ProjectComplexityID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = res.ProjectComplexityID, True) AndAlso
                                     If(res.ProjectTypeID.HasValue, res.ProjectTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTTYPEID) = res.ProjectTypeID, True) AndAlso
                                     If(res.TaxAuthorityID.HasValue, res.TaxAuthorityID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = res.TaxAuthorityID, True) AndAlso
                                     If(res.AdminUID.HasValue, res.AdminUID.HasValue AndAlso row.Field(Of Integer?)(Fields.ADMINUID) = res.AdminUID, True) AndAlso
                                     If(res.TaxContactUID.HasValue, res.TaxContactUID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXCONTACTUID) = res.TaxContactUID, True) AndAlso
                                     If(res.ProjectStatusID.HasValue, res.ProjectStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTSTATUSID) = res.ProjectStatusID, True) AndAlso
                                     If(res.HasNoParentProject, res.HasNoParentProject AndAlso row.Field(Of Boolean)(Fields.HASNOPARENTPROJECT), True)
                            Select row
                ' The query is lazy, so ToList forces it to run here, inside the try. Any error
                ' from the filtering is then caught and wrapped, instead of surfacing later when
                ' the rows are used.
                filtered = filtered.ToList()
            Catch ex As Exception
                ' Adds a message naming this silo and keeps the original error as the inner
                ' exception.
                Throw New Exception("Linq filtering exception for Project_List", ex)
            End Try
            ' An empty match falls back to Clone, since CopyToDataTable throws on an empty
            ' sequence. The result then has the master columns and no rows. The query has already
            ' run inside the try, so Count and CopyToDataTable read the stored rows.
            If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
                ' Builds a new table from the matching rows. It follows the structure of those
                ' rows' table, so the result has the same columns as MasterData.
                res.MasterData = filtered.CopyToDataTable
            Else
                res.MasterData = MasterData.Clone
            End If
		Else
            ' DataTable.Copy duplicates both the structure and all rows, so changes to the result
            ' do not reach this item's MasterData.
            res.MasterData = MasterData.Copy
		End If
        Return res
    End Function

End Class

''' <summary>
''' Column names of the project-list result set. ApplyLinq reads the ID and flag columns among them
''' when filtering MasterData.
''' </summary>
Public Module Fields
    Public ASSIGNEDTOUID As String = "ASSIGNEDTOUID"
    Public CLIENTID As String = "CLIENTID"
    Public FILTERTAXYEAR As String = "FILTERTAXYEAR"
    Public FORMQTY As String = "FORMQTY"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public PROJECTID As String = "PROJECTID"
    Public PROJECTNAME As String = "PROJECTNAME"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
    Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
    Public TAXYEARTEXT As String = "TAXYEARTEXT"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
    Public ASSIGNEDTOUSERDISPLAYNAME As String = "ASSIGNEDTOUSERDISPLAYNAME"
    Public INHOUSEKPISTATUSNAME As String = "INHOUSEKPISTATUSNAME"
    Public ROLEKPISTATUSNAME As String = "ROLEKPISTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ADMINUID As String = "ADMINUID"
    Public ADMINUSERDISPLAYNAME As String = "ADMINUSERDISPLAYNAME"
    Public TAXCONTACTUID As String = "TAXCONTACTUID"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
    Public FILTERWORKFLOWSTATUSID As String = "FILTERWORKFLOWSTATUSID"
    Public PROJECTSTATUSID As String = "PROJECTSTATUSID"
    Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
    Public COMPOSITEDUEDATE As String = "COMPOSITEDUEDATE"
    Public ISURGENT As String = "ISURGENT"
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
    Public CLIENTREF As String = "CLIENTREF"
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public INHOUSEDAYS As String = "INHOUSEDAYS"
    Public TEAMROLEDAYS As String = "TEAMROLEDAYS"
    Public FRONTLOADERUSERDISPLAYNAME As String = "FRONTLOADERUSERDISPLAYNAME"
    Public PREPARERUSERDISPLAYNAME As String = "PREPARERUSERDISPLAYNAME"
    Public REVIEWERUSERDISPLAYNAME As String = "REVIEWERUSERDISPLAYNAME"
    Public SIGNERUSERDISPLAYNAME As String = "SIGNERUSERDISPLAYNAME"
    Public HASLEGACYPROJECT As String = "HASLEGACYPROJECT"
    Public LEGACYPROJECTID As String = "LEGACYPROJECTID"
    Public CHILDPROJECTCOUNT As String = "CHILDPROJECTCOUNT"
    Public PARENTPROJECTFULLNAME As String = "PARENTPROJECTFULLNAME"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public COMPLETEDDATE As String = "COMPLETEDDATE"
    Public CLIENTEMAILADDRESS As String = "CLIENTEMAILADDRESS"
    Public SALESPERSONUSERDISPLAYNAME As String = "SALESPERSONUSERDISPLAYNAME"
End Module

End Namespace
