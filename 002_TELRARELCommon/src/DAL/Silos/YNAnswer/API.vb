' Fetches YN answers through usp_GetYNAnswer, caches each fetched table per instance, and serves
' later calls from a cached table that is narrowed in memory. Get resolves WebUID to a user name
' when one is given; row security makes WebUID required. It then prunes expired entries and looks
' for a cached item whose fetch filters cover the request. If none fits, it runs the procedure
' with IsYes, YNAnswerID and IsNotUnsure and caches the result. Either way, ApplyLinq builds a new
' CacheItem that carries the requested filters and a filtered copy of the data, so the cached
' table is not handed to the caller.
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.YNAnswer

    Public Class API


        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String
        ''' <summary>
        ''' True only when exactly one cached entry has this ID; two entries sharing an ID also give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)

            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "YNAnswer"
            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' A False flag or a Nothing ID leaves that column unfiltered. WebUID only serves to look
        ''' up the locking user name and is not sent to the procedure.
        ''' </summary>
        Public Function [Get](Optional IsYes as Boolean = false, Optional YNAnswerID as Integer? = Nothing, Optional IsNotUnsure as Boolean = false, Optional WebUID As Integer? = Nothing) As CacheItem

            ' The request values become this item's fetch parameters if no cached entry fits.
            Dim item As New CacheItem(IsYes, YNAnswerID, IsNotUnsure)

            item.ProcName = "usp_GetYNAnswer"
            item.RootName = "YNAnswer"
            item.RootDisplayName = "YNAnswer"

            Dim LockedWebUser As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' With row security on, a call without WebUID returns at once with no data, and
                ' only this path passes True as the last Finalise argument.
                If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                If WebUID.HasValue Then
                    ' A failed security lookup is reported through its ExtendedErrorMessage.
                    Dim data As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not data.Success Then
                        item.Finalise(LockedWebUser, Nothing, data.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    End If
                    ' The composite user name from the first row is passed to Finalise on every
                    ' later path.
                    LockedWebUser = data.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' One pass over the queue that keeps only unexpired entries.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Scans from the latest expiry downward and stops at the first usable entry, which
                ' then replaces item.
                For Each cached As CacheItem In (From entry In CacheItemList Order By entry.ExpiryDateTime Descending)
                    ' A truncated table may lack rows that another filter would want, so it is
                    ' reused only when all three parameters match.
                    If cached.IsMaxRows Then
                        If Not Helpers.GeneralHelpers.ExactMatch(cached.IsYes, IsYes) OrElse
                            Not Helpers.GeneralHelpers.ExactMatch(cached.YNAnswerID, YNAnswerID) OrElse
                            Not Helpers.GeneralHelpers.ExactMatch(cached.IsNotUnsure, IsNotUnsure) Then
                            Continue For
                        End If
                        item = cached
                        Exit For
                    Else
                        ' An entry fetched with IsYes True is skipped when the request has IsYes
                        ' False, while one fetched with False serves either value because
                        ' ApplyLinq narrows the rows afterwards.
                        If cached.IsYes AndAlso cached.IsYes <> IsYes Then
                            Continue For
                        End If
                        ' An entry fetched for all IDs (Nothing) fits any requested ID; otherwise
                        ' the IDs must match. For example, a cached (False, Nothing, False) entry
                        ' serves a request for (True, 7, True), which ApplyLinq then narrows.
                        If cached.YNAnswerID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(cached.YNAnswerID, YNAnswerID) Then
                            If cached.IsNotUnsure AndAlso cached.IsNotUnsure <> IsNotUnsure Then
                                Continue For
                            End If
                            item = cached
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                Next
                ' MasterData is still Nothing when no cached entry fitted, so the procedure runs
                ' with this item's parameters.
                If item.MasterData Is Nothing Then
                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetYNAnswer)
                    item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetYNAnswer)
                    item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetYNAnswer)
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim data As New DataTable
                    Dim tick As Long = Date.Now.Ticks
                    item.Parameters = item.SQLParameters
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = item.QueryTimeout,
                                .CommandText = item.ProcName
                            }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()
                        Dim count As Integer = data.Rows.Count
                        ' A MaxRows with no value trims nothing. For example, 620 rows against
                        ' MaxRows 500 keep the first 500 and set IsMaxRows, which later limits
                        ' reuse of this entry to exact matches.
                        If count > item.MaxRows Then
                            item.IsMaxRows = True
                            data = (From row In data.AsEnumerable Take item.MaxRows.Value).CopyToDataTable
                        End If
                        item.MasterData = data
                        ' Added only after a successful fill, so a failed fetch never enters the
                        ' cache.
                        CacheItemList.Add(item)
                        item.Finalise(LockedWebUser, tick, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        item.Finalise(LockedWebUser, tick, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(LockedWebUser, tick, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failure returns the unfiltered item here, without ApplyLinq or the
                    ' max-rows handler.
                    If Not item.Success Then
                        Return item
                    End If
                End If
                If item.IsMaxRows Then
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                ' Narrows the data to the requested filters even when the cached entry matched
                ' exactly.
                Return item.ApplyLinq(IsYes, YNAnswerID, IsNotUnsure)
            Finally
                ' Runs on every return, including the early ones made before any hourglass was
                ' shown.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property IsYes As Boolean
        Public Property YNAnswerID As Integer?
        Public Property IsNotUnsure As Boolean

        ''' <summary>
        ''' Built fresh from the current property values on each read, so LinqParameters always has
        ''' three entries.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("IsYes", SqlDbType.Bit, ParameterDirection.Input, IsYes),
                    ParameterHelper.CreateParameter("YNAnswerID", SqlDbType.Int, ParameterDirection.Input, YNAnswerID),
                    ParameterHelper.CreateParameter("IsNotUnsure", SqlDbType.Bit, ParameterDirection.Input, IsNotUnsure)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets the backing fields of the auto-properties directly.
        ''' </summary>
        Public Sub New(IsYes As Boolean, YNAnswerID as Integer?, IsNotUnsure as Boolean)

            _IsYes = IsYes
            _YNAnswerID = YNAnswerID
            _IsNotUnsure = IsNotUnsure

        End Sub

        ''' <summary>
        ''' Builds a new item instead of changing this one, so the cached entry keeps its fetch
        ''' parameters and its table.
        ''' </summary>
        Public Function ApplyLinq(IsYes As Boolean, YNAnswerID as Integer?, IsNotUnsure as Boolean) As CacheItem

            ' Starts from this item's values and then overwrites the three filters with the
            ' requested ones.
            Dim LinqCacheItem As CacheItem = New CacheItem(_IsYes, _YNAnswerID, _IsNotUnsure)

            LinqCacheItem.IsYes = IsYes
            LinqCacheItem.YNAnswerID = YNAnswerID
            LinqCacheItem.IsNotUnsure = IsNotUnsure

            LinqCacheItem.CacheItemID = CacheItemID
            LinqCacheItem.CacheExpiryMins = CacheExpiryMins
            LinqCacheItem.ExpiryDateTime = ExpiryDateTime
            LinqCacheItem.ProcName = ProcName
            LinqCacheItem.RootName = RootName
            LinqCacheItem.RootDisplayName = RootDisplayName

            LinqCacheItem.IsMaxRows = IsMaxRows

            ' Always true here because SQLParameters has three entries; the unfiltered copy below
            ' would serve only an empty parameter list.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim Result As IEnumerable(Of DataRow)
                Try
                    ' A False flag leaves its column unfiltered, and True requires the column to
                    ' be True. A YNAnswerID of Nothing matches every ID. ToList runs the query
                    ' inside this Try.
                    Result =
                        From row As DataRow In MasterData.AsEnumerable
                        Where
                            (
                                (
                                    Not LinqCacheItem.IsYes OrElse
                                    (
                                        LinqCacheItem.IsYes AndAlso
                                        row.Field(Of Boolean)(Fields.ISYES)
                                    )
                                ) AndAlso
                                (
                                    LinqCacheItem.YNAnswerID Is Nothing OrElse
                                    (
                                        LinqCacheItem.YNAnswerID IsNot Nothing AndAlso
                                        row.Field(Of Integer?)(Fields.YNANSWERID) = LinqCacheItem.YNAnswerID
                                    )
                                ) AndAlso
                                (
                                    Not LinqCacheItem.IsNotUnsure OrElse
                                    (
                                        LinqCacheItem.IsNotUnsure AndAlso
                                        row.Field(Of Boolean)(Fields.ISNOTUNSURE)
                                    )
                                )
                            )
                        Select row
                    Result = Result.ToList()
                Catch ex As Exception
                    ' Wraps any failure of the query, such as a DBNull in a flag column that is
                    ' read as Boolean.
                    Throw New Exception("Linq filtering exception for YNAnswer", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row matches, the result
                ' is an empty clone that keeps the columns.
                If Result IsNot Nothing AndAlso Result.Count > 0 Then
                    LinqCacheItem.MasterData = Result.CopyToDataTable
                Else
                    LinqCacheItem.MasterData = MasterData.Clone
                End If
            Else
                LinqCacheItem.MasterData = MasterData.Copy
            End If

            Return LinqCacheItem

        End Function

    End Class

End Namespace
