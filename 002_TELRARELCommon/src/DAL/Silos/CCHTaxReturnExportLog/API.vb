Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR 'This is a convenience, avoiding the need to reference the parent namespace
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog

Namespace DAL.Silos.CCHTaxReturnExportLog
''' <summary>
''' Data access object for the CCHTaxReturnExportLog root.
''' This is called from TELRAREL.Common.Helpers.RENNONOR
''' Alternatively it can be called directly with the db and cache credentials
''' </summary>
Public Class API

	''' <summary>
	''' The same credentials open the connection for both Get and Save.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' The collection providing in-memory cache storage
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

	''' <summary>
	''' The name used as the key to the cache
	''' </summary>
	Friend Property CacheName As String = "CCHTaxReturnExportLog"

	''' <summary>
	''' Checks if an object with the given ID is currently in cache
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' This is True only when exactly one cached item has this ID. Two items sharing an ID
			' give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	''' Constructor sets the db credentials
	''' </summary>
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Get CCHTaxReturnExportLog for the given parameters
	''' </summary>
	''' <param name="CCHExportStatusID"></param>
	''' <param name="TaxReturnExportLogID"></param>
	''' <param name="DateFrom"></param>
	''' <param name="DateTo"></param>
	Public Function [Get](
  Optional ByVal CCHExportStatusID As Integer? = Nothing,
  Optional ByVal TaxReturnExportLogID As Integer? = Nothing,
  Optional ByVal DateFrom As Date? = Nothing,
  Optional ByVal DateTo As Date? = Nothing,
  Optional ByVal DBSearchText As String = Nothing) As CacheItem
		Dim ret As New CacheItem(CCHExportStatusID, TaxReturnExportLogID, DateFrom, DateTo, DBSearchText)
		Dim RowLimitExceeded As Boolean?

		'Setting values to be needed by the Finalise method and for writing to the event log
		ret.ProcName = "usp_GetCCHTaxReturnExportLog"
		ret.RootName = "CCHTaxReturnExportLog"
		ret.RootDisplayName = "CCHTaxReturnExportLog"
		'Variables to be needed by the Finalise method
		Dim errorID As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now
		Try

			'*****************************
			'* STEP 1:                   *
			'* USE IN MEMORY CACHE IF    *
			'* IT EXISTS                 *
			'*****************************
			'1/ Remove all expired cache items (takes each item once and puts back those not yet expired, keeping their order)
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next
			'2/ Lookup cache if it is available. The newest items are always at the end of the bag so OrderByDescending is used
			'The earliest expiry time should be quicker to find for a match
			'There should only be one master cache item or item with specific parameters for data in cache at any time,
			'however just in case there are duplicates, first return the specific match that is found and just get the first one
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' A truncated result holds only the first MaxRows rows, so it cannot be filtered
				' down to serve other requests and is reused only when all five parameters match
				' exactly.
				If item.IsMaxRows Then
					If Not item.CCHExportStatusID.ExactMatch(CCHExportStatusID) OrElse
					 Not item.TaxReturnExportLogID.ExactMatch(TaxReturnExportLogID) OrElse
					 Not item.DateFrom.ExactMatch(DateFrom) OrElse
					 Not item.DateTo.ExactMatch(DateTo) OrElse
					  Not item.DBSearchText.ExactMatch(DBSearchText) Then
						Continue For
					End If
					' The first match in descending expiry order wins. Its data is copied, not
					' shared, by ApplyLinq.
					ret = item
					Exit For
				ElseIf (item.CCHExportStatusID Is Nothing OrElse item.CCHExportStatusID.ExactMatch(CCHExportStatusID)) AndAlso
			   (item.TaxReturnExportLogID Is Nothing OrElse item.TaxReturnExportLogID.ExactMatch(TaxReturnExportLogID)) AndAlso
				item.DateFrom.ExactMatch(DateFrom) AndAlso item.DateTo.ExactMatch(DateTo) AndAlso item.DBSearchText = DBSearchText Then
					ret = item
					Exit For
				End If
			Next
			' MasterData is still Nothing only when no cached item matched.
			If ret.MasterData Is Nothing Then
				'*********************************************************
				'* STEP 2:                                               *
				'* CACHE ITEM WAS NOT FOUND.GET THE DATA FROM THE BACKEND*
				'*********************************************************

				'Assign custom CacheItem properties
				ret.CacheItemID = Date.Now.Ticks
				' Timeout, expiry and row limit are read per call, so changes to the stored
				' settings apply to the next fetch.
				ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetCCHTaxReturnExportLog)
				ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetCCHTaxReturnExportLog)	  'Uses the default entry in the _usp_BCP_GetProcsCacheInfo stored proc
				ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetCCHTaxReturnExportLog)					  'Uses the default entry in the _usp_BCP_GetProcsCacheInfo stored proc

				Dim conn = New Connection     'Use default constructor because ASPNet OAM lookup app settings conn str in the web.config
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				Dim eventLogID As Long = Date.Now.Ticks

				' The parameter list is rebuilt from the current property values before the call.
				ret.Parameters = ret.SQLParameters()		'Encase they have need reset in the Finalise method

				Try
					RENNONOR.ShowDALHourGlass?.Invoke
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ret.QueryTimeout, .CommandText = ret.ProcName}
					' SQLParameters builds a new list on every read, so the command does not get
					' the list stored in ret.Parameters.
					cmd.Parameters.AddRange(ret.SQLParameters.ToArray)
					da.SelectCommand = cmd

					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					'Check if the max rows returned has been exceeded
					RowLimitExceeded = dt.Rows.Count > ret.MaxRows
					If RowLimitExceeded Then
						ret.IsMaxRows = True
						' Only the first MaxRows rows are kept. For example, with MaxRows 500 and
						' 620 rows returned, 500 are cached and IsMaxRows is set.
						dt = dt.AsEnumerable().Take(ret.MaxRows).CopyToDataTable()
					End If

					'Assign the master results to the cache item that has been created 
					ret.MasterData = dt
					' The item is cached only after a successful fill. A failed call never reaches
					' this line, so it leaves nothing in the cache.
					CacheItemList.Add(ret)

					'Finalize procedure (write to the event table)
					ret.Finalise(errorID, eventLogID, Nothing, Nothing, Nothing, False)

				Catch sqlex As SqlException
					ret.Finalise(errorID, eventLogID, Nothing, Nothing, sqlex, False)
				Catch ex As Exception
					ret.Finalise(errorID, eventLogID, Nothing, ex, Nothing, False)
				Finally
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				' A failed fetch returns here without filtering, and MasterData may still be
				' Nothing.
				If Not ret.Success Then
					Return ret
				End If
			End If     'ret.MasterData Is Nothing

			' This runs for cache hits as well as fresh fetches, so the row-limit handler fires
			' every time a truncated result is served.
			If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)

			'Apply any filtering required by this specific CacheItem by parameter matching
			Return ret.ApplyLinq(CCHExportStatusID, TaxReturnExportLogID)
		Finally
			' The hourglass is hidden on every exit, including the early return after a failed
			' fetch.
			RENNONOR.HideDALHourGlass?.Invoke
		End Try

	End Function
	Public Function [Save](
	ByVal TaxReturnExportLogID As Integer?,
	ByVal TaxReturnID As Integer?,
	ByVal CCHReturnID As String,
	Optional ByVal ClientID As Integer? = Nothing
	) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim errorID As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now
		Try

			'Create parameters to be passed in to the stored procedure
			parameters.Add(ParameterHelper.CreateParameter("TaxReturnExportLogID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnExportLogID))
			parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
			parameters.Add(ParameterHelper.CreateParameter("CCHReturnID", SqlDbType.VarChar, ParameterDirection.Input, CCHReturnID))

			'Specifying the event log info to be used by the Finalise method
			Dim ret As New ProcResult With {.ProcName = "usp_SaveCCHTaxReturnExportLog", .RootName = "CCHTaxReturnExportLog", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

			RENNONOR.ShowDALHourGlass?.Invoke
			Dim conn = New Connection()
			Dim cmd As SqlCommand
			Dim eventLogID As Long = Date.Now.Ticks
			Try

				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveCCHTaxReturnExportLog), .CommandText = ret.ProcName}
				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()

				'Check if the identity param was returned
				If cmd.Parameters("@TaxReturnExportLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnExportLogID")
				ret.ReturnValue = cmd.Parameters("@TaxReturnExportLogID").Value

				ret.Finalise(errorID, eventLogID, Nothing, Nothing, Nothing, False)

			Catch sqlex As SqlException
				ret.Finalise(errorID, eventLogID, Nothing, Nothing, sqlex, False)
			Catch ex As Exception
				ret.Finalise(errorID, eventLogID, Nothing, ex, Nothing, False)
			Finally
				' This is in Finally, so the cached lists are cleared whether or not the save
				' succeeded.
				CacheExpiry.ExpireSaveRelatedCache()
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Return ret
		Finally
			' The hourglass is hidden on every exit, including exceptions thrown before the inner
			' Try.
			RENNONOR.HideDALHourGlass?.Invoke
		End Try
	End Function
End Class
''' <summary>
''' CCHTaxReturnExportLog cache expiry methods
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Expire cache when this root is saved
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' Every item in this root's cache and in the four lists below is removed, so the next Get
		' for any of them calls its stored procedure.
		DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()

		DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
		DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
		DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
		DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
	End Sub

End Class
''' <summary>
''' CCHTaxReturnExportLog cache item
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem
	#Region " Properties "
	Public Property CCHExportStatusID As Integer? = Nothing

	Public Property TaxReturnExportLogID As Integer? = Nothing

	Public Property DateFrom As Date? = Nothing

	Public Property DateTo As Date? = Nothing

	Public Property DBSearchText As String = Nothing
	#End Region
	#Region " Dynamic Method Return Values "
	''' <summary>
	''' This property is used when processing the required stored proc call.
	''' Please see the Finalise method in the CacheItem section
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
  ParameterHelper.CreateParameter("CCHExportStatusID", SqlDbType.Int, ParameterDirection.Input, CCHExportStatusID),
  ParameterHelper.CreateParameter("TaxReturnExportLogID", SqlDbType.Int, ParameterDirection.Input, TaxReturnExportLogID),
  ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
  ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
  ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText)
 }
		End Get
	End Property

	''' <summary>
	''' The LinqParameters are also used by the ApplyLinq method in the CacheItem section.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim ret As New List(Of SqlParameter)
			ret.AddRange(SQLParameters)
			Return ret
		End Get
	End Property

	#End Region
	#Region " Constructors "
	Public Sub New()
	End Sub
	''' <summary>
	''' Constructor sets parameters
	''' </summary>
	Public Sub New(ByVal CCHExportStatusID As Integer?, ByVal TaxReturnExportLogID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal DBSearchText As String)
		Me.CCHExportStatusID = CCHExportStatusID
		Me.TaxReturnExportLogID = TaxReturnExportLogID
		Me.DateFrom = DateFrom
		Me.DateTo = DateTo
		Me.DBSearchText = DBSearchText
	End Sub
	#End Region
	#Region " Linq To Dataset "
	''' <summary>
	'''	Filters the MasterData to just the rows required for this CacheItem
	''' </summary>
	''' <returns>A CacheItem populated with cache data</returns>
	Public Function ApplyLinq(ByVal CCHExportStatusID As Integer?, ByVal TaxReturnExportLogID As Integer?) As CacheItem
		'Setting the SpecificData parameters to the next CacheItemStructure that cascades through
		Dim SpecificData As New CacheItem(Me.CCHExportStatusID, Me.TaxReturnExportLogID, DateFrom, DateTo, DBSearchText)
		' A Nothing value here means no filter on that column in ApplyLinq.
		SpecificData.CCHExportStatusID = CCHExportStatusID
		SpecificData.TaxReturnExportLogID = TaxReturnExportLogID
		SpecificData.CacheItemID = CacheItemID
		SpecificData.CacheExpiryMins = CacheExpiryMins
		SpecificData.ExpiryDateTime = ExpiryDateTime
		'Set event log info
		SpecificData.ProcName = ProcName
		SpecificData.RootName = RootName
		SpecificData.RootDisplayName = RootDisplayName
		SpecificData.IsMaxRows = IsMaxRows

		'We know that the incoming master data should be partially filtered with parameters
		'Use Linq on parameters to refine further
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)

			Try
				rows = From row In MasterData.AsEnumerable()
			 Where (SpecificData.CCHExportStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.CCHEXPORTSTATUSID) = SpecificData.CCHExportStatusID) AndAlso
			  (SpecificData.TaxReturnExportLogID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXRETURNEXPORTLOGID) = SpecificData.TaxReturnExportLogID)
			 Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for CCHTaxReturnExportLog", ex)
			End Try


			' CopyToDataTable throws on an empty sequence, so no match is returned as Clone(): the
			' same columns with no rows.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				' Every branch builds a new DataTable, so callers never receive the cached
				' MasterData itself.
				SpecificData.MasterData = rows.CopyToDataTable
			Else
				'Return an empty dataset
				SpecificData.MasterData = MasterData.Clone()
			End If
		Else
			SpecificData.MasterData = MasterData.Copy
		End If

		Return SpecificData

	End Function
	#End Region
End Class
''' <summary>
''' These are the column names used to read rows from the stored procedure result.
''' </summary>
Public Module Fields
	Public ADDEDDATETIME As String = "ADDEDDATETIME"
	Public CCHEXPORTSTATUSID As String = "CCHEXPORTSTATUSID"
	Public CCHEXPORTSTATUSNAME As String = "CCHEXPORTSTATUSNAME"
	Public CCHRETURNID As String = "CCHRETURNID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public READYTOSENDTOCCHTEXT As String = "READYTOSENDTOCCHTEXT"
	Public TAXRETURNEXPORTLOGID As String = "TAXRETURNEXPORTLOGID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public CLIENTID As String = "CLIENTID"
	Public HASERRORORWARNINGMESSAGE As String = "HASERRORORWARNINGMESSAGE"
	Public ERRORMESSAGE As String = "ERRORMESSAGE"
	Public WARNINGMESSAGE As String = "WARNINGMESSAGE"
	Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
	Public SHORTWARNINGMESSAGE As String = "SHORTWARNINGMESSAGE"
	Public HASERRORMESSAGE As String = "HASERRORMESSAGE"
End Module
End Namespace
