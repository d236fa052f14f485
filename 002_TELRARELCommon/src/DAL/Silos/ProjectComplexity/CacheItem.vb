Option Strict On

Namespace DAL.Silos.ProjectComplexity
''' <summary>
''' A cached result for one ProjectComplexityID, or for all IDs when it is Nothing; the inherited
''' members hold the table and expiry data.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property ProjectComplexityID As Integer?

    ''' <summary>
    ''' Builds a fresh single-parameter list on every read, carrying the current
    ''' ProjectComplexityID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID)
                }
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters, so it always holds exactly one parameter and the check in ApplyLinq is
    ''' always met.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim ValueList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            ValueList.AddRange(SQLParameters)
            Return ValueList
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal ProjectComplexityID As Integer?)

        Me.ProjectComplexityID = ProjectComplexityID
    End Sub


    ''' <summary>
    ''' Builds a new item that copies this one's metadata, and fills it with only the rows matching
    ''' the requested ID.
    ''' </summary>
    Public Function ApplyLinq(ByVal ProjectComplexityID As Integer?) As CacheItem

        Dim CacheItem As New CacheItem(Me.ProjectComplexityID)
        ' The result takes the requested ID rather than the cached one; for example, an all-rows
        ' entry asked for ID 7 yields an item with ID 7 and only the rows whose
        ' PROJECTCOMPLEXITYID is 7.
        CacheItem.ProjectComplexityID = ProjectComplexityID
        CacheItem.CacheItemID = CacheItemID
        CacheItem.CacheExpiryMins = CacheExpiryMins
        CacheItem.ExpiryDateTime = ExpiryDateTime
        CacheItem.ProcName = ProcName
        CacheItem.RootName = RootName
        CacheItem.RootDisplayName = RootDisplayName
        CacheItem.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                filteredRows = (From row In MasterData
                                Where
                    ' A Nothing request keeps every row; otherwise each row's nullable ID column
                    ' must equal the request.
                    CacheItem.ProjectComplexityID Is Nothing OrElse CacheItem.ProjectComplexityID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = CacheItem.ProjectComplexityID
                                Select row)

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ProjectComplexity", ex)
            End Try

            ' CopyToDataTable needs at least one row, so when nothing matches, Clone gives an
            ' empty table with the same columns.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                CacheItem.MasterData = filteredRows.CopyToDataTable
            Else
                CacheItem.MasterData = MasterData.Clone
            End If
        Else
            CacheItem.MasterData = MasterData.Copy
        End If

        Return CacheItem
    End Function

End Class
End Namespace
