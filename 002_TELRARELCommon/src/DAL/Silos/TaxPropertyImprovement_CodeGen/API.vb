' Serves TaxPropertyImprovement_CodeGen rows from an in-process cache, filling it from a stored
' procedure on a miss. Get first drops expired entries. It then looks for an entry whose
' TaxReturnID matches, trying the latest expiry first. On a miss it opens a connection with the
' injected credentials and fills a DataTable. It caps the table at the configured maximum rows and
' adds the entry to CacheItemList. Only successful loads are cached. The cached table is then
' filtered by TaxPropertyID through CacheItem.ApplyLinq, and Get returns that copy. Failed loads
' are returned unfiltered. The show and hide hourglass callbacks bracket the work.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPropertyImprovement_CodeGen

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance. BlockingCollection allows the take-and-re-add
        ''' pruning below to run while other calls read the list.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPropertyImprovement_CodeGen"

        ''' <summary>
        ''' True only when exactly one entry carries the given CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' TaxReturnID is the database key. TaxPropertyID narrows the returned rows in memory only,
        ''' so one cached load serves every TaxPropertyID of a return.
        ''' </summary>
        Public Function [Get]( _
                 Optional TaxPropertyID As Integer? = Nothing _
               , Optional TaxReturnID As Integer? = Nothing _
        ) As CacheItem

            Dim ci As CacheItem
            ' This default entry has no MasterData. It survives the search only on a miss, which
            ' is how a miss is detected below.
            Dim ff As CacheItem = New CacheItem(TaxReturnID) With {
                .ProcName = "usp_GetTaxPropertyImprovement_CodeGen",
                .RootName = "TaxPropertyImprovement_CodeGen",
                .RootDisplayName = "TaxPropertyImprovement_CodeGen"
            }
            Dim query As String = Nothing

            ' Records activity time before any cache or database work.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'remove expired cache entries from the list
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop count is fixed before it starts, so each entry is taken once.
                    ' Entries whose ExpiryDateTime is not after now are not put back.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'find any in-date matching cache entry in the list
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Both branches apply the same TaxReturnID test, so capped and uncapped
                    ' entries match alike.
                    If item.IsMaxRows Then
                        If Not item.TaxReturnID.ExactMatch(TaxReturnID) Then
                            Continue For
                        End If
                    Else
                        If Not item.TaxReturnID.ExactMatch(TaxReturnID) Then
                            Continue For
                        End If
                    End If
                    ff = item
                    Exit For
                Next

                'if matching cache entry not found then get the data
                If ff.MasterData Is Nothing Then

                    ' Tick count of the load time serves as the entry's ID, which CacheExists
                    ' looks up.
                    ff.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap are all looked up per stored procedure
                    ' from RENNONOR.DataLayer.
                    ff.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPropertyImprovement_CodeGen)
                    ff.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPropertyImprovement_CodeGen)
                    ff.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPropertyImprovement_CodeGen)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    ff.Parameters = ff.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                                             _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ff.QueryTimeout,
                            .CommandText = ff.ProcName
                        }
                        ' The parameter list is rebuilt here rather than reusing ff.Parameters. A
                        ' SqlParameter can belong to only one command's collection.
                        cmd.Parameters.AddRange(ff.SQLParameters.ToArray)
                        dataAdapter.SelectCommand = cmd

                        dt.BeginLoadData()
                        dataAdapter.Fill(dt)
                        dt.EndLoadData()

                        ' If MaxRows is 500 and the procedure returns 650 rows, the first 500 are
                        ' kept and IsMaxRows is set. Later users of this entry are then told the
                        ' data is truncated.
                        If dt.Rows.Count > ff.MaxRows Then
                            ff.IsMaxRows = True
                            dt = (From row As DataRow In dt Take ff.MaxRows).CopyToDataTable
                        End If

                        ff.MasterData = dt
                        ' Reached only when the fill succeeded. On an exception the entry is
                        ' finalised with the error and never cached.
                        CacheItemList.Add(ff)

                        ff.Finalise(query, startTicks, Nothing, Nothing, Nothing, False)

                    Catch hsq As SqlException
                        ff.Finalise(query, startTicks, Nothing, Nothing, hsq, False)
                    Catch ex As Exception
                        ff.Finalise(query, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' A failed entry goes back as is, without the TaxPropertyID filter.
                    If ff.Success = False Then
                        ci = ff
                        Return ci
                    End If

                End If

                If ff.IsMaxRows Then
                    ' Raised for cache hits as well as fresh loads, whenever the stored rows were
                    ' capped.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ff)
                End If

                ' The filtered copy is what callers receive. The cached entry keeps every row for
                ' the return.
                ci = ff.ApplyLinq(TaxPropertyID)

            Finally
                ' Runs on the early failure return too, so the hourglass is always hidden.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return ci

        End Function

    End Class

End Namespace
