' Loads the simple list of advance child tax credit rows for a tax return from a stored procedure
' and keeps each result in an in-memory cache. API.Get checks row security, drops expired cache
' entries, and reuses a cached entry whose TaxReturnID matches. Otherwise it runs the procedure,
' trims the rows to the configured limit and stores the result. Every successful call ends in
' CacheItem.ApplyLinq, which returns a new item holding its own DataTable filtered to the user's
' clients. The cache list is per API instance and is shared by all calls on it.
Imports System.ComponentModel
Imports Google.Authenticator
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Dto
Imports TELRAREL.Common.DAL.Models
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAdvanceChildTaxCredit_SimpleList

	''' <summary>
	''' These column names are used to read rows. CLIENTID is the column ApplyLinq filters on.
	''' </summary>
	Public Module Fields
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TAXADVANCECHILDTAXCREDITFULLNAME As String = "TAXADVANCECHILDTAXCREDITFULLNAME"
		Public TAXADVANCECHILDTAXCREDITID As String = "TAXADVANCECHILDTAXCREDITID"
		Public CLIENTID As String = "CLIENTID"
	End Module

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' This holds the cached results for this instance. Get adds fetched items here and prunes
		''' expired ones on each call.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxAdvanceChildTaxCredit_SimpleList"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' The result is True only when exactly one entry has the id, so two entries with
				' the same id give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
			Dim ReturnCacheItem As CacheItem = New CacheItem(TaxReturnID)
			ReturnCacheItem.ProcName = "usp_GetTaxAdvanceChildTaxCredit_SimpleList"
			ReturnCacheItem.RootName = "TaxAdvanceChildTaxCredit_SimpleList"
			ReturnCacheItem.RootDisplayName = "TaxAdvanceChildTaxCredit_SimpleList"
			Dim compositeUserName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				' When row security is on, a call without WebUID is finalised without querying the
				' database and returned at once.
				If RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
					ReturnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return ReturnCacheItem
				End If
				If WebUID.HasValue Then
					Dim DBUser As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If DBUser.Success = False Then
						ReturnCacheItem.Finalise(compositeUserName, Nothing, DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ReturnCacheItem
					End If
					' This reads the first row of the user result and expects at least one row
					' whenever Success is True.
					compositeUserName = DBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Remove expired items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' The loop runs Count times, using the count taken at the start, so each entry
					' is taken once. Only unexpired entries are put back. For example, with 3
					' entries and 1 expired, 2 remain.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Check if data set is stored in cache
				For Each CachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Both branches apply the same ExactMatch test, so truncated entries are
					' reused just like complete ones. Newer expiry wins because of the ordering.
					If CachedItem.IsMaxRows Then
						If Not ExactMatch(CachedItem.TaxReturnID, TaxReturnID) Then
							Continue For
						End If
						ReturnCacheItem = CachedItem
						Exit For
					Else
						If ExactMatch(CachedItem.TaxReturnID, TaxReturnID) Then
							ReturnCacheItem = CachedItem
							Exit For
						End If
					End If
				Next

				' Cached entries always have MasterData set before they are added, so Nothing here
				' means no cache hit and the database must be queried.
				If ReturnCacheItem.MasterData Is Nothing Then

					ReturnCacheItem.CacheItemID = DateTime.Now.Ticks
					ReturnCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_SimpleList)
					ReturnCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_SimpleList)
					ReturnCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit_SimpleList)

					' Set up connection
					Dim Conn As New Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim lngStart As Long = DateTime.Now.Ticks

					ReturnCacheItem.Parameters = ReturnCacheItem.SQLParameters
					Try
						' Display hourglass
						RENNONOR.ShowDALHourGlass?.Invoke()

						' Open connection
						If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(Conn.ConnectionError)
						End If

						' Execute stored proc
						cmd = New SqlCommand()
						cmd.Connection = Conn.Conn
						cmd.CommandType = CommandType.StoredProcedure
						cmd.CommandTimeout = ReturnCacheItem.QueryTimeout
						cmd.CommandText = ReturnCacheItem.ProcName
						cmd.Parameters.AddRange(ReturnCacheItem.SQLParameters.ToArray)
						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' For example, with MaxRows 500 and 620 rows returned, only the first 500
						' rows are kept and the item is flagged as truncated.
						If dt.Rows.Count > ReturnCacheItem.MaxRows Then
							ReturnCacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(ReturnCacheItem.MaxRows.Value).CopyToDataTable
						End If
						ReturnCacheItem.MasterData = dt
						' Only reached after a successful fill. Any exception skips this line, so
						' failed results are never cached.
						CacheItemList.Add(ReturnCacheItem)

						ReturnCacheItem.Finalise(compositeUserName, lngStart, Nothing, Nothing, Nothing, False)
					Catch sqlex As SqlException
						ReturnCacheItem.Finalise(compositeUserName, lngStart, Nothing, Nothing, sqlex, False)
					Catch ex As Exception
						ReturnCacheItem.Finalise(compositeUserName, lngStart, Nothing, ex, Nothing, False)
					Finally
						If Not Conn Is Nothing Then
							Conn.CloseConn()
						End If
						Conn.Dispose()
						da.Dispose()
					End Try

					' A failed item is returned as is, without row filtering.
					If ReturnCacheItem.Success = False Then
						Return ReturnCacheItem
					End If

				End If

				If ReturnCacheItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnCacheItem)
				End If

				Return ReturnCacheItem.ApplyLinq(WebUID)

			Finally
				' The hourglass is hidden on every exit path, including the early returns above.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

	' ****************************************
	' CacheItem
	' ****************************************
	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Overloads Property TaxReturnID As Integer?

		''' <summary>
		''' A new list of new SqlParameter objects is built on each read. This matters because one
		''' parameter can belong to only one command's collection.
		''' </summary>
		Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim p As New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
				Return p
			End Get
		End Property

		Public Overloads ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim p As New List(Of SqlParameter)
				p.AddRange(SQLParameters)
				Return p
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' This copies the cache metadata into a new item, so callers never hold the cached
		''' DataTable itself.
		''' </summary>
		Public Function ApplyLinq(WebUID As Integer?) As CacheItem

			Dim ItemToReturn As CacheItem = New CacheItem(Me.TaxReturnID)
			ItemToReturn.CacheItemID = Me.CacheItemID
			ItemToReturn.CacheExpiryMins = Me.CacheExpiryMins
			ItemToReturn.ExpiryDateTime = Me.ExpiryDateTime
			ItemToReturn.ProcName = Me.ProcName
			ItemToReturn.RootName = Me.RootName
			ItemToReturn.RootDisplayName = Me.RootDisplayName
			ItemToReturn.IsMaxRows = Me.IsMaxRows

			Dim ClientIDList As New List(Of Integer?)

			' Get client foreign keys to which user has access
			If WebUID.HasValue Then
				' This gets the distinct client IDs the user may see, from the row security data.
				ClientIDList = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue Then
				Dim rows As IEnumerable(Of DataRow)
				Try
					' Rows with no CLIENTID are always kept. The WebUID test here is always false
					' because this branch requires WebUID.
					rows = From row In Me.MasterData
						   Where WebUID.HasValue = False OrElse row.Field(Of Integer?)(Fields.CLIENTID).HasValue = False OrElse
							   ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
						   Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxAdvanceChildTaxCredit_SimpleList", ex)
				End Try
				' When no rows pass the filter, Clone gives the schema with no rows, because
				' CopyToDataTable throws on an empty sequence.
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					ItemToReturn.MasterData = rows.CopyToDataTable()
				Else
					ItemToReturn.MasterData = Me.MasterData.Clone
				End If
			Else
				' Without a WebUID, a full copy of every row is returned.
				ItemToReturn.MasterData = Me.MasterData.Copy
			End If
			Return ItemToReturn
		End Function

	End Class

	Public Class CacheExpiry
	End Class

End Namespace
