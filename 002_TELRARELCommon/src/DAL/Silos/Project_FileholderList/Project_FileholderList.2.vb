' Describes a cached project list result set: column name constants for reading its rows, and a
' cache item that holds six optional integer filters. SQLParameters turns those filters into
' stored procedure input parameters. ApplyLinq makes a new cache item from one that is already
' loaded. It copies the cache metadata, replaces four of the filters and narrows MasterData in
' memory instead of querying again. AssignedToUID and FilterWorkflowStatusID carry over unchanged
' and never filter rows.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_FileholderList
''' <summary>
''' Column names as they appear in MasterData. Lookups are by name, so each value must match the
''' result set column exactly, or Field throws when a row is read.
''' </summary>
Public Module Fields

    Public ASSIGNEDTOUID As String = "ASSIGNEDTOUID"
    Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
    Public CHILDPROJECTCOUNT As String = "CHILDPROJECTCOUNT"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public COMPOSITEDUEDATE As String = "COMPOSITEDUEDATE"
    Public FILTERWORKFLOWSTATUSID As String = "FILTERWORKFLOWSTATUSID"
    Public FORMQTY As String = "FORMQTY"
    Public HASLEGACYPROJECT As String = "HASLEGACYPROJECT"
    Public ISURGENT As String = "ISURGENT"
    Public LEGACYPROJECTID As String = "LEGACYPROJECTID"
    Public OFFICENAME As String = "OFFICENAME"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public PROJECTID As String = "PROJECTID"
    Public PROJECTSTATUSID As String = "PROJECTSTATUSID"
    Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
    Public TAXYEARTEXT As String = "TAXYEARTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public PROJECTNAME As String = "PROJECTNAME"
    Public TEAMROLEDAYS As String = "TEAMROLEDAYS"

End Module


Public Class CacheItem
    Inherits Framework.CacheItem

    '=== COLUMNS ==============================================================================================================================================================================================

    Public Property AssignedToUID As Integer?
    ''' <summary>
    ''' Nothing means no filter on this column when ApplyLinq runs.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property FilterWorkflowStatusID As Integer?
    Public Property ProjectStatusID As Integer?
    Public Property ProjectTypeID As Integer?
    Public Property TaxAuthorityID As Integer?

    '=== PARAMETERS ===========================================================================================================================================================================================

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list is built on every read, so each caller gets its own SqlParameter objects.
            ' A SqlParameter can belong to only one command's parameter collection at a time.
            Return New List(Of SqlParameter) From
            {
            ParameterHelper.CreateParameter("AssignedToUID", SqlDbType.Int, ParameterDirection.Input, AssignedToUID),
            ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
            ParameterHelper.CreateParameter("FilterWorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, FilterWorkflowStatusID),
            ParameterHelper.CreateParameter("ProjectStatusID", SqlDbType.Int, ParameterDirection.Input, ProjectStatusID),
            ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
            ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID)
            }
        End Get
    End Property

    '=== COLUMN PARAMETERS FOR LINQ QUERIES ON THE CACHE DATA =================================================================================================================================================

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' A copy of SQLParameters. ApplyLinq uses only its count to decide whether to filter.
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    '==========================================================================================================================================================================================================
    Public Sub New()
    End Sub

    ''' <summary>
    ''' ApplyLinq uses this constructor to start from the current item's six filter values.
    ''' </summary>
    Public Sub New(AssignedToUID As Integer?, ClientID As Integer?, FilterWorkflowStatusID As Integer?, ProjectStatusID As Integer?, ProjectTypeID As Integer?, TaxAuthorityID As Integer?)
        Me.AssignedToUID = AssignedToUID
        Me.ClientID = ClientID
        Me.FilterWorkflowStatusID = FilterWorkflowStatusID
        Me.ProjectStatusID = ProjectStatusID
        Me.ProjectTypeID = ProjectTypeID
        Me.TaxAuthorityID = TaxAuthorityID
    End Sub

    '=== LINQ FILTERING ON THE CACHE DATA =====================================================================================================================================================================

    Public Function ApplyLinq(ClientID As Integer?, ProjectStatusID As Integer?, ProjectTypeID As Integer?, TaxAuthorityID As Integer?) As CacheItem

        ' Starts with this item's filters and then overwrites four of them with the arguments. A
        ' Nothing argument clears that filter instead of keeping the old one. For example,
        ' ApplyLinq(5, Nothing, Nothing, Nothing) on an item with ProjectStatusID 2 gives ClientID
        ' 5 and ProjectStatusID Nothing.
        Dim result As New CacheItem(AssignedToUID, Me.ClientID, FilterWorkflowStatusID, Me.ProjectStatusID, Me.ProjectTypeID, Me.TaxAuthorityID)
        result.ClientID = ClientID
        result.ProjectStatusID = ProjectStatusID
        result.ProjectTypeID = ProjectTypeID
        result.TaxAuthorityID = TaxAuthorityID
        ' The derived item keeps the source's identity and expiry. IsMaxRows carries over because
        ' the filtered rows come only from this item's MasterData.
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim rows As IEnumerable(Of DataRow)

            Try
                ' A filter with no value passes every row. Otherwise the row's nullable column
                ' must equal it, and a NULL column yields Nothing, which Where treats as False. So
                ' ClientID 7 keeps rows with CLIENTID 7 and drops rows with 3 or NULL. The query
                ' is deferred: rows are read when rows.Count runs below, so errors from reading
                ' columns appear there.
                rows = From row In MasterData.AsEnumerable
                       Where (Not result.ClientID.HasValue OrElse (result.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID)) AndAlso
                             (Not result.ProjectStatusID.HasValue OrElse (result.ProjectStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTSTATUSID) = result.ProjectStatusID)) AndAlso
                             (Not result.ProjectTypeID.HasValue OrElse (result.ProjectTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTTYPEID) = result.ProjectTypeID)) AndAlso
                             (Not result.TaxAuthorityID.HasValue OrElse (result.TaxAuthorityID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = result.TaxAuthorityID))
                       Select row
            Catch ex As Exception
                ' Wraps the error with the silo name and keeps the original as the inner
                ' exception.
                Throw New Exception("Linq filtering exception for Project_FileholderList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives an
            ' empty table with the same columns. rows.Count and CopyToDataTable each run the
            ' filter.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If

        Else
            ' Copy duplicates the schema and the rows, so the derived item never shares a
            ' DataTable with its source.
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class
End Namespace
