' Get returns WorkflowType rows, serving them from a shared in-memory cache where possible and
' otherwise from the usp_GetWorkflowType stored procedure. Each call first drops expired entries,
' then searches the remaining entries for one that covers the requested ID and name. On a miss it
' loads a table with the credentials given to the constructor, caps it at MaxRows, caches it and
' finalises it. The cached entry is never handed out: ApplyLinq returns a filtered copy.
Imports Microsoft.Data

Namespace DAL.Silos.WorkflowType

    Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "WorkflowType"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry has this ID, so a duplicate ID also gives
				' False; IDs are taken from DateTime.Now.Ticks at load.
				Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional WorkflowTypeID? As Integer = Nothing, Optional WorkflowTypeName As String = Nothing) As CacheItem

            Dim ci As New CacheItem(WorkflowTypeID, WorkflowTypeName)
            ci.ProcName = "usp_GetWorkflowType"
            ci.RootName = "WorkflowType"
            ci.RootDisplayName = "WorkflowType"
			Dim msg As String = Nothing

			Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try

                ' The count is fixed before the loop and the default BlockingCollection is a FIFO
                ' queue, so each entry is taken once and re-added at the back only if it has not
                ' yet expired.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken) 'remove any expired cache item
                Next

                ' Entries with the latest expiry are tried first, so the freshest matching load
                ' wins.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A truncated entry may lack rows for other filters, so it is reused only when
                    ' both its ID and its name pass ExactMatch against the request.
                    If item.IsMaxRows Then
						If Not Helpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) OrElse Not Helpers.ExactMatch(item.WorkflowTypeName, WorkflowTypeName) Then
							Continue For
						Else
							ci = item
							Exit For
						End If
					Else
                        ' A full entry with unset filters covers any request: an entry loaded with
                        ' ID Nothing and name Nothing matches a request for ID 5.
                        If (Not item.WorkflowTypeID.HasValue OrElse Helpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID)) _
                        AndAlso (item.WorkflowTypeName Is Nothing OrElse Helpers.ExactMatch(item.WorkflowTypeName, WorkflowTypeName)) Then
                            ci = item
							Exit For
						End If
					End If

				Next

				' MasterData is still Nothing only when no cached entry matched and ci is the
				' fresh item made above.
				If ci.MasterData Is Nothing Then

					ci.CacheItemID = DateTime.Now.Ticks
                    ci.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWorkflowType)
                    ci.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWorkflowType)
                    ci.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWorkflowType)

					Dim conn As New Framework.Connection
					Dim sqlCmd As SqlClient.SqlCommand = Nothing
					Dim da As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim msSql As Long = DateTime.Now.Ticks
                    ci.Parameters = ci.SQLParameters

					Try

						Helpers.RENNONOR.ShowDALHourGlass?.Invoke
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

						sqlCmd = New SqlClient.SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName
						}

                        sqlCmd.Parameters.AddRange(ci.SQLParameters.ToArray)
						da.SelectCommand = sqlCmd

						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

                        ' ensure only max rows is used
                        Dim rowCount As Integer = dt.Rows.Count
                        ' With MaxRows 100 and 150 rows returned, IsMaxRows is set and only the
                        ' first 100 rows are kept.
                        If rowCount > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(ci.MaxRows).CopyToDataTable()
                        End If
                        ci.MasterData = dt
						CacheItemList.Add(ci)

                        ci.Finalise(msg, msSql, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException

                        ci.Finalise(msg, msSql, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        ci.Finalise(msg, msSql, Nothing, ex, Nothing, False)

                    Finally

                        conn?.CloseConn
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed load is returned as is, without filtering or the max-rows handler.
                    If Not ci.Success Then Return ci

                End If

                If ci.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

				Return ci.ApplyLinq(WorkflowTypeID, WorkflowTypeName)

			Finally
				' Hide runs on every path, including cache hits where Show was never invoked.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke
			End Try

		End Function

	End Class

End Namespace
