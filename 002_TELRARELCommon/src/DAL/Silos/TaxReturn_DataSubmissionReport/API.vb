' Serves the data-submission report for an optional tax return, reusing a cached result when one
' fits and otherwise running the stored procedure. Get first drops expired cache items, then
' searches the rest, latest expiry first, for an exact TaxReturnID match. On a miss it loads the
' timeout, expiry and row-limit settings, fills a DataTable, caps it at MaxRows and adds it to the
' shared cache list. The indexer reports whether exactly one cached item has a given CacheItemID,
' and the hide-hourglass callback runs on every exit from Get.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports System.Linq

Namespace DAL.Silos.TaxReturn_DataSubmissionReport

	Public Class API
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' A BlockingCollection lets several callers add and take cache items at the same time;
        ''' each API instance has its own list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_DataSubmissionReport"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Dim oItemList = Me.CacheItemList.Where(Function(item) item.CacheItemID = id)
				' No match and two or more matches both count as not cached.
				Return If(oItemList?.Count = 1, True, False)
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		Public Function [Get]( _
			Optional ByVal TaxReturnID As Integer? = Nothing _
			) As CacheItem

			Dim oCacheItem As New CacheItem(TaxReturnID)

			oCacheItem.ProcName = "usp_GetTaxReturn_DataSubmissionReport"
			oCacheItem.RootName = "TaxReturn_DataSubmissionReport"
			oCacheItem.RootDisplayName = "TaxReturn_DataSubmissionReport"

			Dim sError As String = Nothing

			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' The bound is read once, and each item is taken and re-added only if it has not
				' expired, so after the loop only live items remain.
				For n = 1 To Me.CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
				Next
				' Both branches reuse an item only when its TaxReturnID exactly matches the
				' request, Nothing included; the match that expires latest wins.
				For Each item In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
					If item.IsMaxRows Then
						If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False Then
							Continue For
						End If
						oCacheItem = item
						Exit For
					Else
						If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							oCacheItem = item
							Exit For
						End If
					End If
				Next

				' A newly built item has no MasterData, so this branch runs only on a cache miss.
				If oCacheItem.MasterData Is Nothing Then

					' The tick count gives the item an ID that CacheExists can look up later.
					oCacheItem.CacheItemID = DateTime.Now.Ticks
					oCacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReport)
					oCacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReport)
					oCacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_DataSubmissionReport)

					Dim oConn As New Framework.Connection
					Dim oCmd As SqlCommand
					Dim oSqlDataAdapter As New SqlDataAdapter
					Dim oData As New DataTable
					Dim iTicksAtStart As Long = DateTime.Now.Ticks

					oCacheItem.Parameters = oCacheItem.SQLParameters

					Try
						TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(oConn.ConnectionError)
						End If

						oCmd = New SqlCommand With {
							.Connection = oConn.Conn,
							.CommandType = System.Data.CommandType.StoredProcedure,
							.CommandTimeout = oCacheItem.QueryTimeout,
							.CommandText = oCacheItem.ProcName
						}
						' Reading the property calls CreateParameter again rather than reusing the
						' list already stored in Parameters.
						oCmd.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
						oSqlDataAdapter.SelectCommand = oCmd

						oData.BeginLoadData()
						oSqlDataAdapter.Fill(oData)
						oData.EndLoadData()

						Dim iTotalRows As Integer = oData.Rows.Count

						' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
						' first 500 rows are kept.
						If (iTotalRows > oCacheItem.MaxRows) Then
							oCacheItem.IsMaxRows = True
							oData = (From oItem In oData Take oCacheItem.MaxRows).CopyToDataTable
                        End If

                        oCacheItem.MasterData = oData

                        ' Only a successful fill reaches this line, so a failed load is never
                        ' cached.
                        Me.CacheItemList.Add(oCacheItem)
                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        oCacheItem.Finalise(sError, iTicksAtStart, Nothing, ex, Nothing, False)

                    Finally

                        oConn?.CloseConn()
                        oConn.Dispose()
                        oSqlDataAdapter.Dispose()

                    End Try

                    ' A failed item is returned before the max-rows callback can run.
                    If oCacheItem.Success = False Then
                        Return oCacheItem
                    End If

                End If

                If oCacheItem.IsMaxRows Then
                    TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)
                End If

                Return oCacheItem

            Finally

                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

	End Class


End Namespace
