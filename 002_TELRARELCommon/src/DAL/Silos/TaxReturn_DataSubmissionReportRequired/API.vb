' Serves the required-data-submission report, which takes no parameters, so any unexpired cached
' table can answer a request. Get removes expired items and takes the one with the latest expiry
' if there is one. Otherwise it runs the stored procedure, caps the rows at the configured MaxRows
' and caches the result in the shared list. The indexer reports whether exactly one cached item
' has a given CacheItemID, and the hide-hourglass callback runs on every exit from Get.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Linq

Namespace DAL.Silos.TaxReturn_DataSubmissionReportRequired

	Public Class API
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_DataSubmissionReportRequired"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Dim oItemList = Me.CacheItemList.Where(Function(item) item.CacheItemID = id)
				' Returns True only for exactly one match; two or more matches, or none, give
				' False.
				Return If(oItemList?.Count = 1, True, False)
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function [Get]() As CacheItem

			Dim oCacheItem As New CacheItem

			oCacheItem.ProcName = "usp_GetTaxReturn_DataSubmissionReportRequired"
			oCacheItem.RootName = "TaxReturn_DataSubmissionReportRequired"
			oCacheItem.RootDisplayName = "TaxReturn_DataSubmissionReportRequired"

			Dim sError As String = Nothing

			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' The bound is read once at the start; each item is taken and re-added only if its
				' ExpiryDateTime is still later than now, which leaves only live items.
				For n = 1 To Me.CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
				Next
				' With no key to match, the first item in descending expiry order is the cached
				' table that lasts longest, and the loop ends at once.
				For Each item In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
					oCacheItem = item
					Exit For
				Next

				' Only a cache miss leaves MasterData unset, so the database is queried only then.
				If oCacheItem.MasterData Is Nothing Then

					oCacheItem.CacheItemID = DateTime.Now.Ticks
					oCacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReportRequired)
					oCacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReportRequired)
					oCacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReportRequired)

					Dim oConn As New Framework.Connection
					Dim oCmd As SqlCommand
					Dim oSqlDataAdapter As New SqlDataAdapter
					Dim oData As New DataTable
					Dim iTicksAtStart As Long = DateTime.Now.Ticks

					' This item's SQLParameters list is empty, so the procedure is called with no
					' arguments.
					oCacheItem.Parameters = oCacheItem.SQLParameters

					Try
						TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(oConn.ConnectionError)
						End If

						oCmd = New SqlCommand With {
							.Connection = oConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = oCacheItem.QueryTimeout,
							.CommandText = oCacheItem.ProcName
						}
						oCmd.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
						oSqlDataAdapter.SelectCommand = oCmd

						oData.BeginLoadData()
						oSqlDataAdapter.Fill(oData)
						oData.EndLoadData()

						Dim iTotalRows As Integer = oData.Rows.Count

						' With MaxRows 1000 and 1,200 rows returned, IsMaxRows becomes True and
						' every row after the first 1000 is dropped.
						If (iTotalRows > oCacheItem.MaxRows) Then
							oCacheItem.IsMaxRows = True
							oData = (From oItem In oData Take oCacheItem.MaxRows).CopyToDataTable
                        End If

                        oCacheItem.MasterData = oData

                        ' This line is reached only after Fill succeeds, so a failed load is not
                        ' cached and the next call runs the query again.
                        Me.CacheItemList.Add(oCacheItem)
                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs whether the fill worked or threw, so the connection and adapter are
                        ' released on both paths.
                        oConn?.CloseConn()
                        oConn.Dispose()
                        oSqlDataAdapter.Dispose()

                    End Try

                    If oCacheItem.Success = False Then
                        Return oCacheItem
                    End If

                End If

                If oCacheItem.IsMaxRows Then
                    ' Runs for cached and newly loaded items alike whenever the item was
                    ' truncated.
                    TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)
                End If

                Return oCacheItem

            Finally

                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

	End Class


End Namespace
