' Serves tax-return question-screen rows through an in-memory cache held by each API instance.
' API.Get checks row security and resolves the caller's composite username, then prunes expired
' entries and reuses the newest cached item with the same TaxReturnID. On a miss it runs
' usp_GetTaxReturn_QuestionScreen, caps the rows at the configured maximum and adds the result to
' CacheItemList. In every successful case CacheItem.ApplyLinq then builds a new item whose rows
' are filtered by screen name, question screen and the clients the WebUID may see, so the cached
' table stays as fetched.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers  
Imports System.Data
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_QuestionScreen  

''' <summary>
''' Column names of the procedure's result set; ApplyLinq reads CLIENTID, SCREENFULLNAME and
''' QUESTIONSCREENID from rows by these names.
''' </summary>
Public Module Fields
	Public SCREENFULLNAME As String = "SCREENFULLNAME"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public QUESTIONSCREENID As String = "QUESTIONSCREENID"
	Public CLIENTID As String = "CLIENTID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public CAPTION As String = "CAPTION"
	Public QUESTIONSTATUSID As String = "QUESTIONSTATUSID"
End Module

Public Class API
	
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Cache of fetched results for this API instance; Get prunes expired entries from it and adds
	''' each newly fetched item.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxReturn_QuestionScreen"

	Public Sub New(byVal appDbCredentials As AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		_appDbCredentials = appDbCredentials
	End Sub
	
	''' <summary>
	''' True only when exactly one cached item has this id, so both zero and duplicate ids give
	''' False.
	''' </summary>
	Public ReadOnly Property CacheExists(byVal id As Long) As Boolean
		Get
			Return (From item As CacheItem
					In CacheItemList
					Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ByVal ScreenFullName As String = Nothing _
				, Optional ByVal TaxReturnID As Int32? = Nothing _
				, Optional ByVal QuestionScreenID As Int32? = Nothing _
				, Optional ByVal WebUID As Int32? = Nothing) As CacheItem
		' TaxReturnID is the only stored-procedure parameter, so it is set here and serves both as
		' the query input and as the cache key.
		Dim rtn As New CacheItem(TaxReturnID)
		With rtn
			.ProcName = "usp_GetTaxReturn_QuestionScreen"
			.RootName = "TaxReturn_QuestionScreen"
			.RootDisplayName = "TDO"
			Dim compositeUsername As String = Nothing
			
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				' With row security on, a call without a WebUID returns a finalised item with no
				' data before any cache or database work.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return rtn
				End If

				' The security lookup must succeed, and its first row supplies the composite
				' username that is passed to every later Finalise call.
				If WebUID IsNot Nothing Then
					Dim cacheItemDALSecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If cacheItemDALSecurity.Success = False Then
						.Finalise(compositeUsername, Nothing, cacheItemDALSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
						Return rtn
					End If
					compositeUsername = cacheItemDALSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Takes each item that was present at the start once and re-adds only those not
				' yet expired, so expired entries drop out of the cache.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'================
				'return cacheItem which is within expiryDateTime and clientID and ... 
				'================
				For Each item In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
					' Items are scanned with the latest expiry first, so the most recently cached
					' match wins; truncated and complete items alike are reused only when
					' ExactMatch holds for TaxReturnID.
					If item.IsMaxRows = True Then
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False Then
							Continue For
						End If
						rtn = item
						Exit For
					Else
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							rtn = item
							Exit For
						End If
					End If
				Next

				' MasterData is still Nothing only when no cached item matched, because every
				' cached item had its table set before it was added.
				If rtn.MasterData Is Nothing Then
					'===================
					'if no cache then get from db
					'===================
					rtn.CacheItemID = DateTime.Now.Ticks
					rtn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionScreen)
					rtn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionScreen)
					rtn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_QuestionScreen)
					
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
						' The hourglass shown here is hidden by the outer Finally, which also runs
						' on cache hits and early returns.
						RENNONOR.ShowDALHourGlass?.Invoke
						'---------------
						'open connection
						'---------------	
						If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							' A failed open is turned into an exception so that the general
							' handler below records it through Finalise.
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
						' Example: with MaxRows 500, 750 returned rows keep the first 500 and set
						' IsMaxRows, which later triggers HandleDALIsMaxRows.
						If returnedRows > rtn.MaxRows Then
							rtn.IsMaxRows = True
							data = (From row In data.AsEnumerable Take CInt(rtn.MaxRows)).CopyToDataTable
						End If                           
					
					
						rtn.MasterData = data
						' Only a successful fill reaches this point, so failed queries are not
						' cached and the next call tries the database again.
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

					' On failure, the unfiltered item carrying the error recorded by Finalise is
					' returned without going through ApplyLinq.
					If .Success = False Then
						Return rtn
					End If					
				End If
				' Runs for both freshly fetched and cached truncated items, so the handler fires
				' each time such an item is served.
				If rtn.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(rtn)
				End If


				' ApplyLinq returns a new item, which leaves the cached MasterData intact for
				' other callers to filter differently.
				Return rtn.ApplyLinq(ScreenFullName, QuestionScreenID, WebUID)
			Finally
				RENNONOR.HideDALHourGlass?.Invoke
			End Try
		End With
	End Function
    
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits Framework.CacheItem

	'============================================
	'Parameters for sp
	'============================================    
	Public Property TaxReturnID() As Int32?
	''' <summary>
	''' Built anew on each read; Get uses it both for Parameters and for the command's parameter
	''' list.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)     
			}
		End Get
	End Property
		
	'============================================
	'Parameters for linq
	'============================================    
	Public Property ScreenFullName() As String
	Public Property QuestionScreenID() As Int32?
	''' <summary>
	''' Holds the two linq filter values followed by the stored-procedure parameter, three entries
	''' in all.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			Dim rtnItems As List(Of SqlParameter) = New List(Of SqlParameter) From {
				  ParameterHelper.CreateParameter("ScreenFullName", SqlDbType.VarChar, ParameterDirection.Input, ScreenFullName),
				  ParameterHelper.CreateParameter("QuestionScreenID", SqlDbType.Int, ParameterDirection.Input, QuestionScreenID)
			}
			rtnItems.AddRange(SQLParameters)
			Return rtnItems
		End Get
	End Property
		
    Public Sub New
    End Sub
    Public Sub New(byVal TaxReturnID As Int32?)
        Me.TaxReturnID = TaxReturnID
    End Sub
	
    ''' <summary>
    ''' Copies the cache metadata into a new item that carries the caller's filters, then fills its
    ''' MasterData with the matching rows of this item's table.
    ''' </summary>
    Public Function ApplyLinq(byVal ScreenFullName As String _
                , byVal QuestionScreenID As Int32? _
				, byVal WebUID As Int32?) As CacheItem
        
        Dim rtn As New CacheItem(TaxReturnID)
		rtn.ScreenFullName = ScreenFullName
		rtn.QuestionScreenID = QuestionScreenID
		rtn.CacheItemID = CacheItemID
		rtn.CacheExpiryMins =CacheExpiryMins
		rtn.ExpiryDateTime = ExpiryDateTime
		rtn.ProcName = ProcName
		rtn.RootName = RootName
		rtn.RootDisplayName = RootDisplayName
		rtn.IsMaxRows = IsMaxRows
		
		'================
		'get rowSecurity data
		'================
        Dim clientIDs As New List(Of Int32?)
		If WebUID IsNot Nothing Then
			' Distinct CLIENTID values the WebUID may access; rows are kept only if their client
			' is in this list or they have no client.
			clientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Int32?)(RowSecurity.Fields.CLIENTID)
		End If
        '================
        '#SP_LinqCode
        '================
        If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
            Dim filteredData As IEnumerable(Of DataRow)
            Try
                ' A row passes when all three tests hold. First, its CLIENTID is null or allowed,
                ' which is checked only when a WebUID is given. Second, its SCREENFULLNAME equals
                ' the filter ignoring case, with a null column read as empty. Third, its
                ' QUESTIONSCREENID equals the filter. A Nothing filter skips its test; for
                ' example, ScreenFullName "income" keeps a row holding "INCOME".
                filteredData = 
						From row In MasterData
                        Where ((WebUID Is Nothing OrElse (row.Field(Of Int32?)(Fields.CLIENTID) Is Nothing OrElse clientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID)))) _
							   AndAlso (rtn.ScreenFullName Is Nothing OrElse If(row.Field(Of String)(Fields.SCREENFULLNAME), "").ToUpper = rtn.ScreenFullName.ToUpper) _
							   AndAlso (If(rtn.QuestionScreenID Is Nothing _
										   , True _
										   , If(rtn.QuestionScreenID Is Nothing, False, row.Field(Of Int32?)(Fields.QUESTIONSCREENID) = rtn.QuestionScreenID))))
                        Select row
            Catch ex As Exception
                ' Adds the silo name to errors raised while building the query; the query itself
                ' is deferred and runs when Count and CopyToDataTable enumerate it.
                Throw New Exception("Linq filtering exception for TaxReturn_QuestionScreen", ex)
            End Try
            
            ' CopyToDataTable throws on an empty sequence, so when nothing matches a schema-only
            ' Clone with zero rows is used instead.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
				rtn.MasterData = filteredData.CopyToDataTable
			Else
				rtn.MasterData = MasterData.Clone
			End If
        Else
            rtn.MasterData = MasterData.Copy
        End If
		
		Return rtn
	End Function
		
End Class
End Namespace
