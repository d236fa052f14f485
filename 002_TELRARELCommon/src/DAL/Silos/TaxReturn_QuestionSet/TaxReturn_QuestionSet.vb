' Serves tax-return question-set rows with the same flow as the question-screen silo: Get checks
' row security, resolves the composite username, prunes expired cache entries and looks for a
' reusable item before running usp_GetTaxReturn_QuestionSet. The cache key has five parts:
' QuestionID, TaxReturnID, IsFlagged, IsValid and ReportSectionID. A complete cached result can
' answer a narrower request than the one that produced it. Fresh results are capped at the
' configured MaxRows and cached, and each successful result goes through ApplyLinq with the
' caller's filters.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers  
Imports System.Data
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Silos
Namespace DAL.Silos.TaxReturn_QuestionSet  

Public Class API
	
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Cache used by every Get on this instance; entries leave it only through the expiry pass in
	''' Get.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxReturn_QuestionSet"
	Public Sub New(byVal appDbCredentials As AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		_appDbCredentials = appDbCredentials
	End Sub
	
	''' <summary>
	''' True only when exactly one cached item carries this id.
	''' </summary>
	Public ReadOnly Property CacheExists(byVal id As Long) As Boolean
		Get
			Return (From item As CacheItem
					In CacheItemList
					Where item.CacheItemID = id).Count = 1
		End Get
	End Property
		
	Public Function [Get](Optional ByVal QuestionID As Int32? = Nothing _
				, Optional ByVal TaxReturnID As Int32? = Nothing _
				, Optional ByVal IsFlagged As Boolean  = False _
				, Optional ByVal IsValid As Boolean  = False _
				, Optional ByVal ReportSectionID As Int32? = Nothing _
				, Optional ByVal WebUID As Int32? = Nothing) As CacheItem
		' All five request values are stored on the new item, so a fetched result is cached under
		' the values it was requested with.
		Dim rtn As New CacheItem(QuestionID, TaxReturnID, IsFlagged, IsValid, ReportSectionID)
		Dim compositeUsername As String = Nothing
		With rtn
			.ProcName = "usp_GetTaxReturn_QuestionSet"
			.RootName = "TaxReturn_QuestionSet"
			.RootDisplayName = "TDO"
	
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' With row security on, a call without a WebUID is finalised and returned empty
				' before any cache or database work.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return rtn
				End If

				' A failed security lookup ends the call with its error; otherwise the first row
				' gives the composite username.
				If WebUID IsNot Nothing Then
					Dim cacheItemDALSecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If cacheItemDALSecurity.Success = False Then
						.Finalise(compositeUsername, Nothing, cacheItemDALSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
						Return rtn
					End If
					compositeUsername = cacheItemDALSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Takes each item present at the start once and re-adds only unexpired ones, which
				' drops expired entries.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'================
				'return cacheItem which is within expiryDateTime and clientID and ... 
				'================
				For Each item In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
					' A truncated item lacks every row past MaxRows, so it is reused only when all
					' five keys match exactly.
					If item.IsMaxRows = True Then
						If GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) = False _
								OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False _
							OrElse GeneralHelpers.ExactMatch(item.IsFlagged, IsFlagged) = False _
								OrElse GeneralHelpers.ExactMatch(item.IsValid, IsValid) = False _
								OrElse GeneralHelpers.ExactMatch(item.ReportSectionID, ReportSectionID) = False Then
							Continue For
						End If
						rtn = item
						Exit For
					Else
						' A complete item also serves narrower requests. An unset QuestionID or
						' ReportSectionID, or a False IsFlagged or IsValid, on the item accepts
						' any requested value, while TaxReturnID must always match. Example: an
						' item cached with QuestionID Nothing and TaxReturnID 7 answers a request
						' for QuestionID 12 and TaxReturnID 7.
						If (item.QuestionID Is Nothing OrElse GeneralHelpers.ExactMatch(item.QuestionID, QuestionID)) AndAlso 
							GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso 
							(item.IsFlagged = False OrElse item.IsFlagged = IsFlagged) AndAlso 
							(item.IsValid = False OrElse item.IsValid = IsValid) AndAlso 
							(item.ReportSectionID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ReportSectionID, ReportSectionID)) Then
							rtn = item
							Exit For
						End If

					End If
				Next

				' Still Nothing only on a cache miss; the timeout, expiry and row cap come from
				' per-procedure configuration.
				If rtn.MasterData Is Nothing Then
					'===================
					'if no cache then get from db
					'===================
					rtn.CacheItemID = DateTime.Now.Ticks
					rtn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionSet)
					rtn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionSet)
					rtn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionSet)
					Dim dbConn As New Connection
					Dim command As SqlCommand
					Dim dataAdaptor = New SqlDataAdapter
					Dim data = New DataTable

					Dim startTicks As Long = DateTime.Now.Ticks
					'---------------
					'set sp params and calculate overload for reporting and security
					'---------------                        
					.Parameters = .SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke
						'---------------
						'open connection
						'---------------	
						If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							' A failed open becomes an exception so the general handler records it
							' through Finalise.
							Throw New Exception(dbConn.ConnectionError)
						End If
						'-------------
						'create command and set parameters
						'-------------
						command = New SqlCommand() With {
							.Connection = dbConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeOut = rtn.QueryTimeout,
							.CommandText = rtn.Procname
						}
						command.Parameters.AddRange(rtn.SQLParameters.ToArray)
						
						'-------------
						'fill the dataset
						'-------------
						dataAdaptor.SelectCommand = command
						data.BeginLoadData()
						dataAdaptor.Fill(data)
						data.EndLoadData()
						
						'-------------
						'check if dataset exceeds max rows
						'-------------
						Dim returnedRows As Int32 = data.Rows.Count
						' Rows beyond MaxRows are dropped and IsMaxRows is set, which limits later
						' reuse to exact matches.
						If returnedRows > rtn.MaxRows Then
							rtn.IsMaxRows = True
							data = (From row In data.AsEnumerable Take CInt(rtn.MaxRows)).CopyToDataTable
						End If                           
					
					
						rtn.MasterData = data
						' Only a successful fill reaches here, so failed queries are not cached.
						CacheItemList.Add(rtn)

						.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
					Catch exSql As SqlException
						.Finalise(compositeUsername, startTicks, Nothing, Nothing, exSQL, False)
					Catch ex As Exception
						.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
					Finally
						If dbConn IsNot Nothing Then dbConn.CloseConn()
						dbConn.Dispose()
						dataAdaptor.Dispose()
					End Try

					' On failure the unfiltered item carrying the error is returned without
					' ApplyLinq.
					If .Success = False Then
						Return rtn
					End If					
				End If
				If rtn.IsMaxRows Then
					' Fires for cached truncated items as well as fresh ones.
					RENNONOR.HandleDALIsMaxRows?.Invoke(rtn)
				End If


				' ApplyLinq receives the request's filters, so a broader cached item is narrowed
				' to this request before it is returned.
				Return rtn.ApplyLinq(QuestionID, IsFlagged, IsValid, ReportSectionID, WebUID)
			Finally
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
		End With
	End Function
    

End Class

Public Class CacheExpiry
         
End Class


End Namespace
