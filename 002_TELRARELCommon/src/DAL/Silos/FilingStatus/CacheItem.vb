' Extends the framework cache item with the FilingStatusID filter. Get sends that ID to
' usp_GetFilingStatus, and ApplyLinq later applies it in memory. SQLParameters builds a single
' FilingStatusID input parameter from the current property value each time it is read. ApplyLinq
' reads the cached MasterData and produces a new item holding only the requested rows, leaving the
' cached table unchanged.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Newtonsoft.Json
Imports System.Data.SqlDbType
Namespace DAL.Silos.FilingStatus
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing means all filing statuses. On a cached item this is the ID used for loading; on an
    ''' ApplyLinq result it is the requested ID.
    ''' </summary>
    Public Property FilingStatusID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("FilingStatusID", SqlDbType.Int, ParameterDirection.Input, FilingStatusID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single parameter as SQLParameters, so the list ApplyLinq checks is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim RC As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            RC.AddRange(SQLParameters)
            Return RC
        End Get
    End Property

    Public Sub New()
        'Nothing to do
    End Sub

    Public Sub New(ByVal FilingStatusID As Nullable(Of Integer))
        Me.FilingStatusID = FilingStatusID
    End Sub

    ''' <summary>
    ''' Every path assigns a new DataTable, so the cached MasterData is never altered. Only the
    ''' metadata copied below carries over; QueryTimeout, MaxRows and Parameters stay at their
    ''' defaults.
    ''' </summary>
    Public Function ApplyLinq(ByVal FilingStatusID As Nullable(Of Integer)) _
    As DAL.Silos.FilingStatus.CacheItem

        Dim RC As New DAL.Silos.FilingStatus.CacheItem(Me.FilingStatusID)
        ' Replaces the constructor value with the requested ID, and the filter below uses this ID.
        RC.FilingStatusID = FilingStatusID
        RC.CacheItemID = CacheItemID
        RC.CacheExpiryMins = CacheExpiryMins
        RC.ExpiryDateTime = ExpiryDateTime
        RC.ProcName = ProcName
        RC.RootName = RootName
        RC.RootDisplayName = RootDisplayName
        RC.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim Rows As IEnumerable(Of DataRow)
            Try
                ' Example: if the cache holds IDs 1 to 5, a request for 3 yields one row, and no
                ' requested ID keeps all five. A row whose column is DBNull compares as Nothing
                ' and is dropped whenever an ID is requested.
                Rows = (From row In MasterData
                        Where (Not RC.FilingStatusID.HasValue OrElse (RC.FilingStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.FILINGSTATUSID) = RC.FilingStatusID))
                        Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for FilingStatus", ex)
            End Try

            If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
                RC.MasterData = Rows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is an empty table with the same columns.
                RC.MasterData = MasterData.Clone
            End If
        Else
            RC.MasterData = MasterData.Copy
        End If

        Return RC
    End Function
End Class
End Namespace
