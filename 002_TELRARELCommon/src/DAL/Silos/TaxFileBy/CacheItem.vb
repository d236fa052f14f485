' A cache entry for one TaxFileBy result set, keyed by TaxFileByID and WorkflowTypeID, which also
' become the two procedure parameters. API.Get may reuse an entry loaded for all ids to answer a
' request for one id. ApplyLinq makes that work: it returns a new item that carries the requested
' id and only the rows with that id.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxFileBy.Fields
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxFileBy

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
#Region "SQL Parameters (for PROC and Linq)"

    ''' <summary>
    ''' Nothing means the entry was loaded for every id, which is what lets API.Get reuse it for
    ''' narrower requests.
    ''' </summary>
    Public Property TaxFileByID As Integer?
    Public Property WorkflowTypeID() As Integer?

    ''' <summary>
    ''' Builds a new two-parameter list on every read; null keys are passed through unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(CreateParameter("TaxFileByID", SqlDbType.Int, ParameterDirection.Input, TaxFileByID))
            params.Add(CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

    Public Sub New()

    End Sub

    Public Sub New(taxFileByID As Integer?, WorkflowTypeID As Integer?)
        Me.TaxFileByID = taxFileByID
        Me.WorkflowTypeID = WorkflowTypeID
    End Sub

    Public Function ApplyLinq(TaxFileByID As Integer?) As CacheItem

        ' Starts from the cached keys, but the next line replaces TaxFileByID with the requested
        ' value, so the returned item describes the request rather than the cached load.
        Dim ret As New CacheItem(Me.TaxFileByID, WorkflowTypeID)

        ret.TaxFileByID = TaxFileByID
        ret.CacheItemID = CacheItemID
        ret.CacheExpiryMins = CacheExpiryMins 'vital for OTF
        ret.ExpiryDateTime = ExpiryDateTime
        ret.ProcName = ProcName
        ret.RootName = RootName
        ret.RootDisplayName = RootDisplayName
        ret.IsMaxRows = IsMaxRows

        ' LinqParameters always holds the two procedure parameters, so the filter below runs on
        ' every call.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim filteredCache As IEnumerable(Of DataRow)
            Try
                ' A null requested id keeps all rows; otherwise only rows whose TAXFILEBYID equals
                ' the requested id are kept.
                filteredCache = (From row As DataRow In MasterData
                            Where (If(ret.TaxFileByID Is Nothing, True,
                                ret.TaxFileByID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TAXFILEBYID) = ret.TaxFileByID))
                                Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxFileBy", ex)
            End Try

            ' CopyToDataTable cannot build a table from zero rows, so no match yields a Clone:
            ' same columns, no rows.
            If filteredCache IsNot Nothing AndAlso filteredCache.Count > 0 Then
                ret.MasterData = filteredCache.CopyToDataTable
            Else
                ret.MasterData = MasterData.Clone
            End If
        Else
            ' Copies every row, so caller edits never touch the cached table.
            ret.MasterData = MasterData.Copy
        End If

        Return ret

    End Function

End Class

End Namespace
