' Reads US estimated-tax-payment rows for one tax return through
' usp_GetTaxPayment_USEstimateCodeGen and caches each fetched DataTable in memory, matched by
' TaxReturnID. API.Get first drops expired entries, then looks for a cached match. Only on a miss
' does it open a connection, fill a table, trim it to MaxRows and add it to CacheItemList.
' Whatever item is found or loaded, CacheItem.ApplyLinq returns a new item holding a filtered copy
' of its rows. The IsIRS and IsUSState filters therefore run in memory and are not part of the
' cache match. Fields names the result columns.
Imports System
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPayment_USEstimateCodeGen
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Instance property, not Shared, so each API object keeps its own cache.
		''' BlockingCollection lets concurrent Get calls take and add items without extra locking.
		''' </summary>
		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxPayment_USEstimateCodeGen"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True only when exactly one item has this CacheItemID; two items sharing an ID give
		''' False.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item As CacheItem In CacheItemList
				      Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional IsIRS As Boolean = False,
		                      Optional IsUSState As Boolean = False,
                              Optional TaxReturnID? As Integer = Nothing) As CacheItem
			' Starts with MasterData Nothing, which is how a cache miss is detected further down.
			Dim result As New CacheItem(TaxReturnID)
			result.ProcName = "usp_GetTaxPayment_USEstimateCodeGen"
			result.RootName = "TaxPayment_USEstimateCodeGen"
			result.RootDisplayName = "TaxPayment_USEstimateCodeGen"

			Dim callerMemberName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now

			Try
				' purge any items from the cache that have passed their expiry date
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' The loop bound is read once, so every item present at the start is taken
					' exactly once and only unexpired ones are put back. For example, with three
					' items of which one has expired, there are three takes and two re-adds.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next
				' Newest expiry first, so when several items match the same TaxReturnID the most
				' recently loaded one wins.
				For Each item In (From cacheEntry In CacheItemList
					Order By cacheEntry.ExpiryDateTime Descending)
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							result = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							result = item
							Exit For
						End If
					End If
				Next

				' Still Nothing means no cached item matched, so the rows must be fetched.
				If result.MasterData Is Nothing Then
					' populate 
					result.CacheItemID = Date.Now.Ticks
					' if specified (and valid) then apply the QueryTimeout 
					' value, otherwise the default will be used
					result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_USEstimateCodeGen)
					' if specified (and valid) then apply the CacheExpiryMins 
					' value, otherwise the default will be used
					result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_USEstimateCodeGen)
					' if specified (and valid) then apply the MaxRows 
					' value, otherwise the default will be used
					result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_USEstimateCodeGen)
					Dim snc As New Connection
					Dim scm As SqlCommand
					Dim sda As New SqlDataAdapter
					Dim dt As New DataTable
					' Start time is handed to Finalise with the outcome.
					Dim startTicks As Long = Date.Now.Ticks
					result.Parameters = result.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If Not snc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
						                    _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(snc.ConnectionError)
						End If
						scm = New SqlCommand With {.Connection = snc.Conn, .CommandType = CommandType.StoredProcedure,
						                           .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
						scm.Parameters.AddRange(result.SQLParameters.ToArray)
						sda.SelectCommand = scm
						dt.BeginLoadData()
						sda.Fill(dt)
						dt.EndLoadData()

						' capture the number of returned rows before
						' checking for max rows
						Dim returnedTotalRows = dt.Rows.Count
						' max rows (if specified)
						If returnedTotalRows > result.MaxRows Then
							' With MaxRows 500 and 620 returned rows, the first 500 are kept and
							' the item is flagged. If MaxRows is Nothing, the lifted comparison
							' yields Nothing, which If treats as False, so nothing is trimmed.
							result.IsMaxRows = True
							dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
						End If

						result.MasterData = dt
						' Only a fill that reaches this line is cached; an exception skips the
						' Add, so failures are never stored.
						CacheItemList.Add(result)
						result.Finalise(callerMemberName, startTicks, Nothing, Nothing, Nothing, False)
					Catch sqlEx As SqlException
						result.Finalise(callerMemberName, startTicks, Nothing, Nothing, sqlEx, False)
					Catch ex As Exception
						result.Finalise(callerMemberName, startTicks, Nothing, ex, Nothing, False)
					Finally
						If snc IsNot Nothing Then snc.CloseConn()
						snc.Dispose()
						sda.Dispose()
					End Try
					' A failed load returns unfiltered, with the error recorded by Finalise,
					' instead of going through ApplyLinq.
					If Not result.Success Then Return result
				End If

				' The flag is stored on the cached item, so the handler fires on every later cache
				' hit too, not just the first load.
				If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
				Return result.ApplyLinq(IsIRS, IsUSState)

			Finally
				' Runs on both hit and miss paths, although the hourglass is shown only on a miss.
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
        End Function

    End Class

	Public Class CacheExpiry
    End Class
	Public Class CacheItem
		Inherits Framework.CacheItem

		''' <summary>
		''' Sent as the procedure's only SQL parameter and used as the cache match key.
		''' </summary>
		Public Property TaxReturnID As Integer?
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From
				{
					ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property
		Public Property IsIRS As Boolean
		Public Property IsUSState As Boolean
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter) From
				{
					ParameterHelper.CreateParameter("IsIRS", SqlDbType.Bit, ParameterDirection.Input, IsIRS),
					ParameterHelper.CreateParameter("IsUSState", SqlDbType.Bit, ParameterDirection.Input, IsUSState)
				}
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID? As Integer)
			Me.TaxReturnID = TaxReturnID
		End Sub

		''' <summary>
		''' Builds a fresh item copying the cached item's metadata, so the caller never holds the
		''' cached DataTable itself.
		''' </summary>
		Public Function ApplyLinq(IsIRS As Boolean,
		                          IsUSState As Boolean) As CacheItem
			Dim result As New CacheItem(TaxReturnID) With {
				.IsIRS = IsIRS, .IsUSState = IsUSState, .CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins,
				.ExpiryDateTime = ExpiryDateTime,
				.ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows
			}

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim q As IEnumerable(Of DataRow)
				Try
					' With IsIRS True and IsUSState False, only rows whose ISIRS is true are kept;
					' with both flags False, every row passes. Field(Of Boolean) throws if the
					' column is missing or holds DBNull.
					q = From row As DataRow In MasterData
					Where (Not IsIRS OrElse (IsIRS AndAlso row.Field(Of Boolean)(Fields.ISIRS))) AndAlso _
					      (Not IsUSState OrElse (IsUSState AndAlso row.Field(Of Boolean)(Fields.ISUSSTATE)))
					' Forces the query to run inside the Try, so column errors are wrapped here
					' rather than surfacing later at CopyToDataTable.
					q = q.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxPayment_USEstimateCodeGen", ex)
				End Try

				If q IsNot Nothing AndAlso q.Count > 0 Then
					result.MasterData = q.CopyToDataTable
				Else
					' CopyToDataTable cannot handle an empty sequence, so an empty clone with the
					' same columns is returned instead.
					result.MasterData = Me.MasterData.Clone
				End If

			Else
				result.MasterData = Me.MasterData.Copy
			End If

			Return result
		End Function
	End Class

	''' <summary>
	''' Result column names; only ISIRS and ISUSSTATE are read in this code.
	''' </summary>
	Public Module Fields
		Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
		Public ISIRS As String = "ISIRS"
		Public ISJOINT As String = "ISJOINT"
		Public ISSPOUSE As String = "ISSPOUSE"
		Public ISTAXPAYER As String = "ISTAXPAYER"
		Public ISUSSTATE As String = "ISUSSTATE"
		Public PAGENO As String = "PAGENO"
		Public TAXDATE1USTEXT As String = "TAXDATE1USTEXT"
		Public TAXDATE2USTEXT As String = "TAXDATE2USTEXT"
		Public TAXDATE3USTEXT As String = "TAXDATE3USTEXT"
		Public TAXDATE4USTEXT As String = "TAXDATE4USTEXT"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public USDTAXAMT1 As String = "USDTAXAMT1"
		Public USDTAXAMT2 As String = "USDTAXAMT2"
		Public USDTAXAMT3 As String = "USDTAXAMT3"
		Public USDTAXAMT4 As String = "USDTAXAMT4"
		Public USSTATECODE As String = "USSTATECODE"
	End Module
End Namespace
