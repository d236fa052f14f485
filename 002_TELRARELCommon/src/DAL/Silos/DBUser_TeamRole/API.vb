' Serves the team-role user list from a stored procedure through an in-memory cache keyed by the
' three role flags. Get first purges expired entries from CacheItemList, then looks for the newest
' entry whose flags match the request. It queries the database only when no entry matched. A fresh
' result is cut to the configured row limit, added to the shared list and finalised, and the
' hourglass callbacks bracket the whole call. CacheExists lets callers check whether an entry ID
' is still held.
Imports Microsoft.Data

Namespace DAL.Silos.DBUser_TeamRole
	Public Class API

#Region " Variables "

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Properties "

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_TeamRole"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry carries the ID; IDs come from Date.Now.Ticks
                ' when an entry is fetched.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Omitted flags default to False, because Nothing converts to False for a Boolean, so a
        ''' call with no arguments asks for the all-False combination.
        ''' </summary>
        Public Function [Get](Optional ByVal IsAdmin As Boolean = Nothing, Optional ByVal IsSalesperson As Boolean = Nothing, Optional ByVal IsTaxContact As Boolean = Nothing) As CacheItem
			Dim cacheItem As New CacheItem(IsAdmin, IsSalesperson, IsTaxContact)
				cacheItem.ProcName = "usp_GetDBUser_TeamRole"
				cacheItem.RootName = "DBUser_TeamRole"
				cacheItem.RootDisplayName = "DBUser_TeamRole"

			Dim ErrorMessage As String = Nothing
			Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' Each pass takes one item and puts it back only if it has not expired. Running
				' Count passes cycles once through the items present at the start, so expired
				' entries drop out.
				For n = 1 To CacheItemList.Count ' clear the expired items
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Newest expiry first, so when several entries match, the one fetched most
				' recently wins.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime) ' get the latest item added to the cache (the first match found)
					If item.IsMaxRows Then ' exact check for MaxRows (can be NULL)
						If Common.Helpers.GeneralHelpers.ExactMatch(item.IsAdmin, IsAdmin) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.IsSalesperson, IsSalesperson) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.IsTaxContact, IsTaxContact) Then
							cacheItem = item
							Exit For
						End If
					Else
						' Entries that were cut at MaxRows are matched through ExactMatch above;
						' full entries need plain equality of all three flags.
						If item.IsAdmin = IsAdmin AndAlso item.IsSalesperson = IsSalesperson AndAlso item.IsTaxContact = IsTaxContact Then
							cacheItem = item
							Exit For
						End If
					End If
				Next

				' Still Nothing means no cached entry matched and cacheItem is the new item built
				' above, so the database is queried.
				If cacheItem.MasterData Is Nothing Then
					cacheItem.CacheItemID = Date.Now.Ticks
					cacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDBUser_TeamRole)
					cacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDBUser_TeamRole)
					cacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDBUser_TeamRole)

					Dim conn As New Framework.Connection()
					Dim sqlCmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter()
					Dim dt As New DataTable()
					Dim refTicks As Long = DateTime.Now.Ticks

					' SQLParameters builds a new list on each read, so the command below receives
					' a different list from the one stored here.
					cacheItem.Parameters = cacheItem.SQLParameters

					Try
						Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(conn.ConnectionError)
						End If

						sqlCmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
						sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

						da.SelectCommand = sqlCmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

                        ' this block is used in conjunction with the MaxRows parameter in the sp.  It sets a boolean flag if there are more rows on the database.
                        If dt.Rows.Count > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
						End If
                        ' end of MaxRows block

                        cacheItem.MasterData = dt
                        ' The entry is added before Finalise, so other callers can find it as soon
                        ' as its data is set.
                        CacheItemList.Add(cacheItem) ' add completed dataset to cache
						cacheItem.Finalise(ErrorMessage, refTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlClient.SqlException
						cacheItem.Finalise(ErrorMessage, refTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						cacheItem.Finalise(ErrorMessage, refTicks, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' When the query threw, the Add above was skipped, so nothing is cached and
					' the max-rows handling is not run.
					If Not cacheItem.Success Then Return cacheItem
				End If

				If cacheItem.IsMaxRows Then ' Using helper below as it handles Desktop and Web cases, whereas the webform typically uses a Control or Usercontrol object which is less accessible when creating a helper.
                    Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

				Return cacheItem

			Finally
				' Runs on every exit, including cache hits where the show callback was never
				' invoked.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

	End Class
End Namespace
