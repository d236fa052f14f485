' Holds one cached ChangeLog_List result together with the six filter values it was requested
' with. SQLParameters turns those values into input parameters for the stored procedure, and
' API.Get compares them when deciding whether a cached entry can serve a new request. ApplyLinq
' makes the copy handed to callers: it keeps only the rows matching the caller's AddedByUID,
' ChangeLogTypeID and ProcRootID, leaving the cached instance's own data and filter values
' untouched.
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ChangeLog_List

    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property AddedByUID As Integer?
        Public Property ChangeLogTypeID As Integer?
        Public Property ProcRootID As Integer?
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Builds a new list on each read and passes the nullable properties as they stand, typing
        ''' the dates as SqlDbType.Date and the IDs as Int.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
            ParameterHelper.CreateParameter("DateFrom", System.Data.SqlDbType.Date, ParameterDirection.Input, DateFrom),
            ParameterHelper.CreateParameter("DateTo", System.Data.SqlDbType.Date, ParameterDirection.Input, DateTo),
            ParameterHelper.CreateParameter("AddedByUID", System.Data.SqlDbType.Int, ParameterDirection.Input, AddedByUID),
            ParameterHelper.CreateParameter("ChangeLogTypeID", System.Data.SqlDbType.Int, ParameterDirection.Input, ChangeLogTypeID),
            ParameterHelper.CreateParameter("ProcRootID", System.Data.SqlDbType.Int, ParameterDirection.Input, ProcRootID),
            ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Holds the same six parameters as SQLParameters in a new list; ApplyLinq tests its count
        ''' to choose between filtering and a plain copy.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim linqParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                linqParams.AddRange(SQLParameters)

                Return linqParams
            End Get
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets the six filter values only; this constructor does not set ProcName, expiry or
        ''' MasterData.
        ''' </summary>
        Public Sub New(DateFrom As Date?, DateTo As Date?, AddedByUID As Integer?, ChangeLogTypeID As Integer?, ProcRootID As Integer?, TaxReturnID As Integer?)
            With Me
                .DateFrom = DateFrom
                .DateTo = DateTo
                .AddedByUID = AddedByUID
                .ChangeLogTypeID = ChangeLogTypeID
                .ProcRootID = ProcRootID
                .TaxReturnID = TaxReturnID

            End With
        End Sub

        Public Function ApplyLinq(AddedByUID As Integer?, ChangeLogTypeID As Integer?, ProcRootID As Integer?) As CacheItem
            ' Starts from the cached entry's own values, then replaces the three in-memory filters
            ' with the caller's, so the copy reports the filters actually applied.
            Dim cacheItemCopy As New CacheItem(DateFrom, DateTo, Me.AddedByUID, Me.ChangeLogTypeID, Me.ProcRootID, TaxReturnID)
            cacheItemCopy.AddedByUID = AddedByUID
            cacheItemCopy.ChangeLogTypeID = ChangeLogTypeID
            cacheItemCopy.ProcRootID = ProcRootID
            With cacheItemCopy
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows

                If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                    Dim results As IEnumerable(Of System.Data.DataRow)
                    Try
                        ' Each of the three filters is tested only when the requested value is
                        ' set; AddedByUID 7 with the other two Nothing keeps just the rows whose
                        ' ADDEDBYUID column is 7.
                        results = Me.MasterData.AsEnumerable.Where(Function(ByVal row As DataRow)
                                                                       Return If(cacheItemCopy.AddedByUID IsNot Nothing AndAlso cacheItemCopy.ADDEDBYUID IsNot Nothing, row.Field(Of Integer?)(Fields.ADDEDBYUID) = cacheItemCopy.ADDEDBYUID, True) AndAlso If(cacheItemCopy.ChangeLogTypeID IsNot Nothing AndAlso cacheItemCopy.CHANGELOGTYPEID IsNot Nothing, row.Field(Of Integer?)(Fields.CHANGELOGTYPEID) = cacheItemCopy.CHANGELOGTYPEID, True) AndAlso If(cacheItemCopy.ProcRootID IsNot Nothing AndAlso cacheItemCopy.PROCROOTID IsNot Nothing, row.Field(Of Integer?)(Fields.PROCROOTID) = cacheItemCopy.PROCROOTID, True)
                                                                   End Function).Select(Function(row) row)
                    Catch ex As Exception
                        Throw New Exception("Linq filtering exception for ChangeLog_List", ex)
                    End Try

                    ' Where is deferred, so the predicate actually runs inside Count and
                    ' CopyToDataTable here, outside the Try above; CopyToDataTable throws on an
                    ' empty sequence, so a filter that matches nothing yields a Clone with the
                    ' same columns and no rows.
                    If results IsNot Nothing AndAlso results.Count > 0 Then
                        .MasterData = results.CopyToDataTable
                    Else
                        .MasterData = Me.MasterData.Clone
                    End If
                Else
                    ' Without filter parameters the copy gets its own duplicate of the rows, not
                    ' the cached table itself.
                    .MasterData = Me.MasterData.Copy
                End If

            End With
            Return cacheItemCopy
        End Function

    End Class

End Namespace
