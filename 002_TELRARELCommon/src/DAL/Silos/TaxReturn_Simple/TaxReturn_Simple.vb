' Caches the results of the usp_GetTaxReturn_Simple stored procedure by TaxReturnID and returns
' copies of them filtered by row security. API.Get resolves the caller's user name and drops
' expired entries from the shared CacheItemList. It then reuses the newest matching entry, or runs
' the procedure and stores its table. Finally it passes the result through CacheItem.ApplyLinq.
' CacheItem supplies the procedure parameter and filters rows by CLIENTID into a new item, so a
' successful call hands back a copy rather than the cached table, and Fields names the result
' columns.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_Simple

	Public Class API

		''' <summary>
		''' Used only to open the database connection when the procedure has to run.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' Shared by every call to Get; an entry stays until its ExpiryDateTime passes and a later
		''' Get purges it.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)


		Friend Property CacheName As String = "TaxReturn_Simple"


		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID, which is taken from
		''' Date.Now.Ticks at query time rather than from TaxReturnID.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
													Optional WebUID As Integer? = Nothing) As CacheItem

			Dim CacheItem = New CacheItem(TaxReturnID)

			CacheItem.ProcName = "usp_GetTaxReturn_Simple"
			CacheItem.RootName = "TaxReturn_Simple"
			CacheItem.RootDisplayName = "TDO"

			Dim CurrentUser As String = Nothing

			LastActivityDateTime = Date.Now

			Try

				' With row security on, nothing is fetched until a WebUID identifies the user, and
				' the item is finalised with no data and only its last flag set.
				If IsRowSecurity AndAlso Not WebUID.HasValue Then
					'User is not yet known
					CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return CacheItem
				End If

				If WebUID.HasValue Then
					Dim cr = DataLayer.DBUser_DALSecurity.Get(WebUID)

					If Not cr.Success Then
						CacheItem.Finalise(CurrentUser, Nothing, cr.ExtendedErrorMessage, Nothing, Nothing, False)
						Return CacheItem
					End If
					' The first row of the user lookup supplies the composite user name that is
					' later passed to Finalise.
					CurrentUser = cr.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Count is read once, so each entry present at the start is taken once and
				' re-added only if unexpired. Example: three entries with one expired leave two.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Ordering by expiry, newest first, makes the most recently loaded entry win when
				' several match.
				For Each item In CacheItemList.
														OrderByDescending(Function(i) i.ExpiryDateTime)

					Dim cacheItemCurrentlyCached = item

					' Both branches accept a match in the same way.
					If cacheItemCurrentlyCached.IsMaxRows Then
						'we only know rows up to MaxRows

						If ExactMatch(cacheItemCurrentlyCached.TaxReturnID, TaxReturnID) Then

							'this cache must be good, because it included this key, even though it was subject to MaxRows
							CacheItem = cacheItemCurrentlyCached

							Exit For
						End If
					Else

						If ExactMatch(cacheItemCurrentlyCached.TaxReturnID, TaxReturnID) Then
							CacheItem = cacheItemCurrentlyCached
							Exit For
						End If
					End If

				Next

				' A new item has no MasterData, while a cached entry always had its table set
				' before it was added, so this test separates a miss from a hit.
				If CacheItem.MasterData Is Nothing Then

					' The ticks become the ID that CacheExists looks up.
					CacheItem.CacheItemID = Date.Now.Ticks
					CacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Simple)
					CacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Simple)
					CacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Simple)

					Dim dBConnection = New Connection
					Dim cmd As SqlCommand
					Dim da = New SqlDataAdapter
					Dim dt = New DataTable()
					Dim queryStartTicks = Date.Now.Ticks

					' Each read of SQLParameters builds new SqlParameter objects, so this list and
					' the one added to the command are distinct; a SqlParameter can belong to only
					' one collection.
					CacheItem.Parameters = CacheItem.SQLParameters

					Try

						' The hourglass is shown only when the database is queried, but the outer
						' Finally hides it on every path.
						ShowDALHourGlass?.Invoke()

						If Not dBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(dBConnection.ConnectionError)
						End If

						cmd = New SqlCommand() With {.Connection = dBConnection.Conn, .CommandType = CommandType.StoredProcedure}
						cmd.CommandTimeout = CacheItem.QueryTimeout
						cmd.CommandText = CacheItem.ProcName
						cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

						da.SelectCommand = cmd

						dt.BeginLoadData()

						da.Fill(dt)

						dt.EndLoadData()

						Dim rowCount = dt.Rows.Count
						' Example: with MaxRows at 500, a result of 620 rows sets IsMaxRows and
						' keeps only the first 500 rows, and HandleDALIsMaxRows is raised further
						' down.
						Dim isMaxRows = rowCount > CacheItem.MaxRows

						If isMaxRows Then
							CacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
						End If

						CacheItem.MasterData = dt

						' Only an item whose table was filled reaches the cache, because failures
						' thrown earlier jump to the Catch blocks.
						CacheItemList.Add(CacheItem)

						CacheItem.Finalise(CurrentUser, queryStartTicks,
															 Nothing, Nothing, Nothing, False)

					Catch sqlex As SqlException
						' SQL errors and other errors go to different Finalise arguments, so the
						' item records which kind failed.
						CacheItem.Finalise(CurrentUser, queryStartTicks, Nothing, Nothing, sqlex, False)

					Catch ex As Exception
						CacheItem.Finalise(CurrentUser, queryStartTicks, Nothing, ex, Nothing, False)

					Finally

						If dBConnection IsNot Nothing Then
							dBConnection.CloseConn()
						End If
						dBConnection.Dispose()
						da.Dispose()

					End Try

					' A failed item is returned as it is, without row filtering.
					If Not CacheItem.Success Then
						Return CacheItem
					End If

				End If

				If CacheItem.IsMaxRows Then
					HandleDALIsMaxRows?.Invoke(CacheItem)
				End If


				' ApplyLinq builds a new item, so filtering never alters the table held in the
				' cache.
				Return CacheItem.ApplyLinq(WebUID)

			Finally
				HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class 'API

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property TaxReturnID As Integer?


		''' <summary>
		''' Built fresh on every read, so each caller gets its own SqlParameter instances.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property


		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim L = New List(Of SqlParameter)
				L.AddRange(SQLParameters)

				Return L
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' Copies the identifying and expiry metadata into a new item, then gives it a filtered or
		''' full copy of MasterData.
		''' </summary>
		Public Function ApplyLinq(WebUID As Integer?) As CacheItem

			Dim L = Me

			Dim CacheItem = New CacheItem(L.TaxReturnID)
			CacheItem.CacheItemID = L.CacheItemID
			CacheItem.CacheExpiryMins = L.CacheExpiryMins
			CacheItem.ExpiryDateTime = L.ExpiryDateTime
			CacheItem.ProcName = L.ProcName
			CacheItem.RootName = L.RootName
			CacheItem.RootDisplayName = L.RootDisplayName
			CacheItem.IsMaxRows = L.IsMaxRows

			Dim SecurityClientIDs = New List(Of Integer?)

			If WebUID.HasValue Then
				' These are the distinct CLIENTIDs that the RowSecurity silo returns for this
				' user.
				SecurityClientIDs =
																GeneralHelpers.DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
																																					 DAL.Silos.RowSecurity.Fields.CLIENTID)

			End If

			If WebUID.HasValue Then
				Dim QueryResults As IEnumerable(Of DataRow)
				Try
					' A row with no CLIENTID passes for every user; any other row passes only if
					' its CLIENTID is in the user's list. Example: with allowed IDs 3 and 7, rows
					' with 3, 5 and no value keep 3 and the empty one.
					QueryResults = (From row In L.MasterData
													Where Not WebUID.HasValue OrElse
														Not row.Field(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.CLIENTID).HasValue OrElse
														SecurityClientIDs.Contains(row.Field(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.CLIENTID))
													Select row).
														Select(Function(row) row)

				Catch lex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_Simple", lex)
				End Try

				If QueryResults IsNot Nothing AndAlso
					QueryResults.Count > 0 Then
					CacheItem.MasterData = QueryResults.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so an empty result becomes a
					' Clone that holds only the schema.
					CacheItem.MasterData = L.MasterData.Clone
				End If


			Else
				' Without a WebUID the whole table is copied, unfiltered.
				CacheItem.MasterData = L.MasterData.Copy
			End If

			Return CacheItem

		End Function

	End Class 'CacheItem

	''' <summary>
	''' Column names of the procedure's result; CLIENTID is the column that the row-security filter
	''' reads.
	''' </summary>
	Public Module Fields
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
		Public CLIENTID As String = "CLIENTID"
		Public TAXRETURNFILECOUNT As String = "TAXRETURNFILECOUNT"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public VERSIONNO As String = "VERSIONNO"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
		Public ISVERSION2ORGREATER As String = "ISVERSION2ORGREATER"
		Public ISVERSION1 As String = "ISVERSION1"
		Public TAXRETURNSTATUSID_ISCANCELLED As String = "TAXRETURNSTATUSID_ISCANCELLED"
		Public HASTAXRETURNFILE As String = "HASTAXRETURNFILE"
		Public INCLSPOUSE_ISYES As String = "INCLSPOUSE_ISYES"
		Public TAXRETURNTYPENAME As String = "TAXRETURNTYPENAME"
		Public TAXYEAR As String = "TAXYEAR"
		Public ISVERSION3ORLESS As String = "ISVERSION3ORLESS"
		Public ISVERSION4ORGREATER As String = "ISVERSION4ORGREATER"
	End Module

End Namespace
