Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_CodeGen

	''' <summary>
	''' Reads the code-generation dividend list through usp_GetTaxDividend_CodeGen and keeps results
	''' in a cache held by this instance.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxDividend_CodeGen"

		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True only when exactly one cached item has this ID; two items with the same ID also give
		''' False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#Region " Get "

		''' <summary>
		''' IsActive only filters the cached rows and is not sent to the procedure. Active and
		''' all-rows requests for one TaxReturnID share the same cache entry.
		''' </summary>
		Public Function [Get](
			Optional TaxReturnID As Integer? = Nothing,
			Optional IsActive As Boolean = False
		) As CacheItem

			Dim Result As New CacheItem(
				TaxReturnID
			)

			Result.ProcName = $"usp_GetTaxDividend_CodeGen"
			Result.RootName = "TaxDividend_CodeGen"
			Result.RootDisplayName = "TaxDividend_CodeGen"

			' execute get
			Dim errorLocation As String = Nothing
			Helpers.RENNONOR.LastActivityDateTime = Date.Now
			' The outer Finally hides the hourglass on every exit path, including cache hits and
			' the error return.
			Try

				' delete any expired cache
				For n = 1 To Me.CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
				Next

				' seek through the cache items in date order
				For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

					' a max rows request can be satisfied by a max row or an exact request
					If item.IsMaxRows = True Then
						' check max rows request by request
						If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False Then Continue For
						Result = item
						Exit For
					End If

					' an exact match request can only be satisfied by an exact match
					If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = True Then
						Result = item
						Exit For
					End If

				Next

				' item found ? then nothing more to do
				If Result.MasterData Is Nothing Then

					' cache has no data - lets record the time
					Result.CacheItemID = Date.Now.Ticks
					' retrieve dynamic settings
					Result.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend_CodeGen)
					Result.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend_CodeGen)
					Result.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend_CodeGen)

					' setup locals
					Dim dbConnection As New DAL.Framework.Connection
					Dim SQLcmd As SqlClient.SqlCommand
					Dim SQLda As New SqlClient.SqlDataAdapter
					Dim SQLdt As New DataTable
					Dim QueryOpMS As Long = Date.Now.Ticks
					Result.Parameters = Result.SQLParameters

					'execute
					Try

						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						' open a connection
						If dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(dbConnection.ConnectionError)
						End If

						' setup the command object
						SQLcmd = New SqlClient.SqlCommand() With {
							.Connection = dbConnection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = Result.QueryTimeout,
							.CommandText = Result.ProcName
						}

						' add in any parameters
						SQLcmd.Parameters.AddRange(Result.SQLParameters.ToArray)

						' setup the data adapter
						SQLda.SelectCommand = SQLcmd

						' get the data
						SQLdt.BeginLoadData()
						SQLda.Fill(SQLdt)
						SQLdt.EndLoadData()
						' limit rows if necessary
						If SQLdt.Rows.Count > Result.MaxRows Then
							Result.IsMaxRows = True
							SQLdt = SQLdt.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
						End If
						' apply to the CacheItem
						Result.MasterData = SQLdt

						' add to the cache
						Me.CacheItemList.Add(Result)

						' finalise the result
						Result.Finalise(errorLocation, QueryOpMS, Nothing, Nothing, Nothing, False)

					Catch ex_SQL As SqlClient.SqlException
						' Errors are recorded on the result by Finalise rather than thrown. A
						' failure before the Add leaves nothing cached for this request.
						Result.Finalise(errorLocation, QueryOpMS, Nothing, Nothing, ex_SQL, False)
					Catch ex_system As Exception
						Result.Finalise(errorLocation, QueryOpMS, Nothing, ex_system, Nothing, False)
					Finally
						' Runs on success and on failure, so the connection is closed either way.
						If dbConnection IsNot Nothing Then dbConnection.CloseConn()
						dbConnection.Dispose()
						SQLda.Dispose()
					End Try

					' check for error
					If Result.Success = False Then Return Result

				End If

				' handle max rows
				If Result.IsMaxRows = True Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Result)

				' apply linq filtering and return data
				Return Result.ApplyLinq(
					IsActive:=IsActive
				)

			Finally

				' clear down
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

#End Region

	End Class

End Namespace
