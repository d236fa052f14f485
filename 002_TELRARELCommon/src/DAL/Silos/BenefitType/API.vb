' Returns benefit type rows, reusing a cached DataTable where possible and calling
' usp_GetBenefitType otherwise. Get checks row security and the caller's user record, then prunes
' expired items and searches the remaining ones newest first. On a miss it loads the rows, caps
' them at the configured maximum and stores the item. The caller receives a filtered copy from
' ApplyLinq, and the cache list stays per API instance.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.BenefitType
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' One list serves all Get calls on this object. BlockingCollection lets concurrent calls take
    ''' and add items.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BenefitType"
    ''' <summary>
    ''' Returns False both when no item has the ID and when more than one does.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Function [Get](Optional BenefitTypeID As Integer? = Nothing ,Optional WebUID As Integer? = Nothing) As CacheItem
        ' The new item carries the requested ID, so a freshly loaded result is cached under that
        ' ID.
        Dim ci As New CacheItem(BenefitTypeID)

        ci.ProcName = "usp_GetBenefitType"
        ci.RootName = "BenefitType"
        ci.RootDisplayName = "BenefitType"

        Dim CompositeUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            If RENNONOR.IsRowSecurity Then
                If Not WebUID.HasValue Then
                    ' With row security on, a missing WebUID ends the call here with access
                    ' refused, but the hourglass Finally still runs.
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) 'Dont give access
                    Return ci
                End If
            End If

            If WebUID.HasValue Then
                Dim dbUserDal As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not dbUserDal.Success Then
                    ci.Finalise(CompositeUserName, Nothing, dbUserDal.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                End If

                ' An empty user table makes Rows(0) throw, and this Try has only a Finally, so the
                ' caller sees the exception.
                CompositeUserName = dbUserDal.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Each pass removes one item and puts it back only if it has not expired. For example,
            ' 4 items with 2 expired leave 2 after 4 passes.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            For Each item In (From cachedItem In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime))
                If item.IsMaxRows Then 'Get the latest version that matches the parameter value as a constraint is placed on the query which may truncate the results (there may be more results than what this version holds in cache)
                    If Not GeneralHelpers.ExactMatch(item.BenefitTypeID, BenefitTypeID) Then
                        Continue For
                    End If
                    ci = item
                    Exit For
                Else
                    ' An untruncated item with no ID holds all rows and can answer any ID, because
                    ' the rows are filtered later in ApplyLinq.
                    If Not item.BenefitTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.BenefitTypeID, BenefitTypeID) Then
                        ci = item
                        Exit For
                    End If
                End If
            Next

            ' Items enter the list only after their MasterData is set, so Nothing means no cached
            ' item was chosen and a load is needed.
            If ci.MasterData Is Nothing Then
                ' This tick value is the ID that CacheExists searches for.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBenefitType)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBenefitType)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBenefitType)

                Dim conn As New Framework.Connection
                Dim sqlComm As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDa As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim LongStart As Long = Date.Now.Ticks
                ci.Parameters = ci.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    'Get data into dt if not available in cache
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlComm = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray)
                    sqlDa.SelectCommand = sqlComm
                    ' Fill runs with notifications, indexing and constraint checks suspended until
                    ' EndLoadData.
                    dt.BeginLoadData()
                    sqlDa.Fill(dt)
                    dt.EndLoadData()

                    'Set RowCount - Takes nothing into account of parameters
                    Dim RecCount As Integer = dt.Rows.Count

                    ' If MaxRows is Nothing the comparison yields Nothing and the table is kept
                    ' whole. For example, 50 rows with MaxRows 20 keep 20 and set IsMaxRows.
                    If RecCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = dt

                    ' The item is stored before Finalise, holding the unfiltered rows for its ID.
                    CacheItemList.Add(ci)

                    ci.Finalise(CompositeUserName, LongStart, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ci.Finalise(CompositeUserName, LongStart, Nothing, Nothing, ex, False)

                Catch e As Exception
                    ' Non-SQL failures, such as the connection error thrown above, land in a
                    ' separate Finalise argument from SqlException.
                    ci.Finalise(CompositeUserName, LongStart, Nothing, e, Nothing, False)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlDa.Dispose()
                End Try

                ' On failure the item goes back without ApplyLinq or the max-rows handler.
                If Not ci.Success Then Return ci
            End If

            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            Return ci.ApplyLinq(BenefitTypeID)
        Finally
            ' Also runs on the early returns, where ShowDALHourGlass was never called.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
End Namespace
