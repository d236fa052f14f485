' Loads the TopData_TaxReturn result set through a per-instance in-memory cache and filters it by
' tax return. Get first removes expired items from CacheItemList and reuses the item with the
' latest expiry. If no item remains, it runs usp_GetTopData_TaxReturn, trims the rows to MaxRows
' and caches the result. In both cases ApplyLinq returns a filtered copy, so the cached table is
' never handed to callers. The hourglass callbacks wrap the whole call.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TopData_TaxReturn

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' The collection belongs to one API instance and has no bound, so each API object keeps
        ''' its own cache.
        ''' </summary>
        Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so duplicate IDs would
                ' report false.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
            CacheName = "TopData_TaxReturn"
        End Sub

        ''' <summary>
        ''' Passing Nothing for TaxReturnID applies no filter and returns every cached row.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

            Dim ret As New CacheItem
            ret.ProcName = "usp_GetTopData_TaxReturn"
            ret.RootName = "TopData_TaxReturn"
            ret.RootDisplayName = "TopData_TaxReturn"

            Dim currentSub As String = Nothing
            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' The loop bound is read once, so each item present at the start is taken once and
                ' re-added only if unexpired. For example, with three items and one expired, two
                ' remain.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Selects only the first item in order of latest expiry. If the cache is empty,
                ' ret stays the new item with no MasterData.
                For Each dbr As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ret = dbr
                    Exit For
                Next

                ' MasterData is still Nothing only on a cache miss, and only then is the database
                ' queried.
                If ret.MasterData Is Nothing Then
                    ' The current tick count serves as the unique ID that CacheExists looks up.
                    ret.CacheItemID = Date.Now.Ticks
                    ret.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTopData_TaxReturn)
                    ret.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTopData_TaxReturn)
                    ret.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTopData_TaxReturn)
                    Dim dbo As New Framework.Connection
                    Dim dbcmd As SqlCommand
                    Dim dbada As New SqlDataAdapter
                    Dim dbdt As New DataTable
                    Dim ticksStart As Long = Date.Now.Ticks
                    ret.Parameters = ret.SQLParameters

                    Try

                        TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                        ' A failed open throws, and the general handler below passes it to
                        ' Finalise.
                        If Not dbo.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbo.ConnectionError)
                        End If
                        dbcmd = New SqlCommand() With {
                        .Connection = dbo.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ret.QueryTimeout,
                        .CommandText = ret.ProcName}

                        dbcmd.Parameters.AddRange(ret.SQLParameters.ToArray)
                        dbada.SelectCommand = dbcmd
                        dbdt.BeginLoadData()
                        dbada.Fill(dbdt)
                        dbdt.EndLoadData()

                        Dim iRows As Integer = dbdt.Rows.Count

                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' true and only the first 500 rows are kept and cached.
                        If iRows > ret.MaxRows Then
                            ret.IsMaxRows = True
                            dbdt = dbdt.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
                        End If

                        ret.MasterData = dbdt

                        ' The item goes into the cache before Finalise runs.
                        CacheItemList.Add(ret)

                        ret.Finalise(currentSub, ticksStart, Nothing, Nothing, Nothing, False)

                    Catch exSQL As SqlException

                        ret.Finalise(currentSub, ticksStart, Nothing, Nothing, exSQL, False)

                    Catch ex As Exception

                        ret.Finalise(currentSub, ticksStart, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs whether or not the fill succeeded, releasing the connection and the
                        ' adapter.
                        dbo?.CloseConn()
                        dbo.Dispose()
                        dbada.Dispose()

                    End Try

                    ' On failure the unfiltered item is returned, and ApplyLinq is skipped.
                    If Not ret.Success Then
                        Return ret
                    End If

                End If

                ' The flag is kept on the cached item, so later cache hits also invoke the
                ' handler.
                If ret.IsMaxRows Then
                    TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
                End If

                Return ret.ApplyLinq(TaxReturnID)

            Finally
                ' Runs on cache hits too, even when the show callback above never ran.
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem : Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                Return params
            End Get
        End Property

        ' start user/custom fields

        Public Property TaxReturnID As Integer?

        ' end user/custom fields

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                ' This parameter is always added, so the list is never empty and ApplyLinq always
                ' takes its filtering branch.
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Builds a new item that copies the identity, expiry and max-rows metadata but not the
        ''' query settings. The cached source item stays unchanged.
        ''' </summary>
        Public Function ApplyLinq(ByVal TaxReturnID As Integer?) As CacheItem

            Dim ret As New CacheItem With {
                .TaxReturnID = TaxReturnID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim linqResults As IEnumerable(Of DataRow)
                Try

                    ' The nested If reduces to two cases: every row passes when TaxReturnID is
                    ' Nothing, and otherwise only rows whose TAXRETURNID column equals it pass.
                    linqResults = From row In Me.MasterData
                                  Where (If(ret.TaxReturnID Is Nothing, True, (
                                      If(ret.TaxReturnID Is Nothing, False, (row.Field(Of Integer?)(Fields.TAXRETURNID) = ret.TaxReturnID)))))
                                  Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TopData_TaxReturn", ex)
                End Try

                ' When nothing matches, Clone gives an empty table with the same columns. For
                ' example, filtering on an ID absent from the data returns zero rows but keeps the
                ' schema.
                If linqResults IsNot Nothing AndAlso linqResults.Count > 0 Then
                    ret.MasterData = linqResults.CopyToDataTable
                Else
                    ret.MasterData = Me.MasterData.Clone
                End If

            Else

                ret.MasterData = Me.MasterData.Copy

            End If

            Return ret

        End Function

    End Class

End Namespace
