' Reads and saves the non-US self-employment answer of a tax return through two stored procedures,
' keeping read results in an in-memory cache. Get applies the row-security and web-user checks,
' drops expired entries from the shared CacheItemList, reuses a cached entry whose TaxReturnID
' matches, and otherwise runs the fetch procedure, caps the rows at MaxRows and caches the result
' before passing it through ApplyLinq. Save checks the web user's role and row permissions and,
' when change logging is on, captures the old values. It then runs the save procedure, reads back
' the TaxReturnID output parameter, expires related caches and writes a change-log entry. Both
' methods hide the busy indicator in an outer Finally, so it is hidden on every exit path.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Constants.Enums
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_NonUSSelfEmployment
Public Class API

	''' <summary>
	''' Set once in the constructor; each database call opens its own connection with these values.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared by every Get call on this instance; the thread-safe collection allows items to be
	''' taken and re-added during pruning.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxReturn_NonUSSelfEmployment"

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached entry has this ID, so both zero and duplicate
			' entries give False.
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)

		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Database failures are caught and recorded through Finalise on the returned item rather than
	''' thrown to the caller.
	''' </summary>
	Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

		' This item is only used on a cache miss; a matching cached entry replaces it in the loop
		' below.
		Dim retItem As New CacheItem(TaxReturnID) With {
			.ProcName = "usp_GetTaxReturn_NonUSSelfEmployment",
			.RootName = "TaxReturn_NonUSSelfEmployment",
			.RootDisplayName = "TDO"
		}

		Dim comUser As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			Dim isFromCache As Boolean = False

			' With row security on, an anonymous call returns an item with no data and its last
			' Finalise flag set to True, without touching the cache or the database.
			If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

				retItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

				Return retItem

			End If

			If WebUID.HasValue Then

				Dim webUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

				If Not webUserResult.Success Then

					retItem.Finalise(comUser, Nothing, webUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
					Return retItem

				End If

				' Takes the first row of the user lookup; the composite name is passed to every
				' later Finalise call.
				comUser = webUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

			End If

			' The bounds are evaluated once, so the loop runs for the starting Count. Each pass
			' takes one entry and re-adds it only if it has not expired. With the default FIFO
			' queue this visits each entry once. For example, three entries with one expired leave
			' two.
			For n = 1 To CacheItemList.Count
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

			' Entries with the latest expiry are checked first, so the newest match wins. In both
			' branches, the first entry whose TaxReturnID exactly matches replaces retItem and
			' ends the search.
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

				If cachedItem.IsMaxRows Then

					If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
						Continue For
					End If

					retItem = cachedItem

					Exit For

				Else

					If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
						Continue For
					End If

					retItem = cachedItem

					Exit For

				End If

			Next

			' Cached entries always have MasterData, because it is set before Add, so Nothing here
			' means no cache hit.
			If retItem.MasterData Is Nothing Then

				' The current tick count becomes the ID that CacheExists looks up.
				retItem.CacheItemID = DateTime.Now.Ticks
				' Timeout, expiry and row cap are per-procedure settings read from the data layer.
				retItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmployment)
				retItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmployment)
				retItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmployment)

				Dim m_Cnn As New Connection
				Dim m_SqlCmd As SqlClient.SqlCommand
				Dim m_SqlAdap As New SqlClient.SqlDataAdapter
				Dim m_DataTable As New DataTable
				Dim startTime As Long = DateTime.Now.Ticks

				retItem.Parameters = retItem.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open is turned into an exception, so it reaches Finalise through
					' the Catch below.
					If Not m_Cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(m_Cnn.ConnectionError)
					End If

					m_SqlCmd = New SqlClient.SqlCommand With {
						.Connection = m_Cnn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = retItem.QueryTimeout,
						.CommandText = retItem.ProcName
					}

					m_SqlCmd.Parameters.AddRange(retItem.SQLParameters.ToArray)
					m_SqlAdap.SelectCommand = m_SqlCmd

					' Load mode suspends notifications and index maintenance while the adapter
					' fills the table.
					m_DataTable.BeginLoadData()
					m_SqlAdap.Fill(m_DataTable)
					m_DataTable.EndLoadData()

					Dim rowCount As Integer = m_DataTable.Rows.Count

					' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
					' only the first 500 rows are kept; exactly 500 rows are left untouched.
					If rowCount > retItem.MaxRows Then
						retItem.IsMaxRows = True
						m_DataTable = m_DataTable.AsEnumerable.Take(retItem.MaxRows).CopyToDataTable
					End If

					retItem.MasterData = m_DataTable

					' Only successfully filled items are cached; the cached object is the same one
					' returned to the caller.
					CacheItemList.Add(retItem)

					retItem.Finalise(comUser, startTime, Nothing, Nothing, Nothing, isFromCache)

				Catch sqlEx As SqlClient.SqlException

					' SQL errors go to their own Finalise argument, separate from general
					' exceptions.
					retItem.Finalise(comUser, startTime, Nothing, Nothing, sqlEx, isFromCache)

				Catch ex As Exception
					retItem.Finalise(comUser, startTime, Nothing, ex, Nothing, isFromCache)
				Finally

					' The connection and adapter are released whether the query succeeded or
					' failed.
					m_Cnn?.CloseConn()
					m_Cnn.Dispose()

					m_SqlAdap.Dispose()

				End Try

				' A failed fetch returns before the max-rows hook and ApplyLinq.
				If retItem.Success = False Then
					Return retItem
				End If

			End If

			' Runs for capped results from the cache as well as from the database.
			If retItem.IsMaxRows Then
				RENNONOR.HandleDALIsMaxRows?.Invoke(retItem)
			End If

			' ApplyLinq runs on every call, including cache hits, and receives the caller's
			' WebUID.
			Return retItem.ApplyLinq(WebUID)

		Finally

			' Runs on early returns as well, even when the show hook was never reached.
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

    ''' <summary>
    ''' ReturnValue of the result carries the TaxReturnID read back from the procedure's output
    ''' parameter.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, NonUSSelfEmploymentYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

        Dim m_Params As New List(Of SqlClient.SqlParameter)
        Dim comUser As String = Nothing
        ' Controls both the pre-read of current values and the change-log action code (2 when
        ' True, 1 otherwise).
        Dim isInsert As Boolean = TaxReturnID.HasValue
        ' Global default; a web caller's own HASCHANGELOG flag replaces it below.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Declared InputOutput so the procedure can send back the ID that is read after
            ' execution.
            m_Params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            m_Params.Add(ParameterHelper.CreateParameter("NonUSSelfEmploymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSSelfEmploymentYNAnswerID))
            m_Params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim retItem As New ProcResult() With {
				.ProcName = "usp_SaveTaxReturn_NonUSSelfEmployment",
				.RootName = "TaxReturn_NonUSSelfEmployment",
				.Parameters = m_Params,
				.ProcType = ProcType.SAVE
			}

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                retItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)

                Return retItem

            End If

            If WebUID.HasValue Then

                Dim webUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not webUserResult.Success Then

                    retItem.Finalise(comUser, Nothing, webUserResult.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return retItem
                End If

                comUser = webUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = webUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' The user's role must have full access for the number 561; empty data means the
                ' role lacks it.
                Dim roleIsFullAccessResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                If Not roleIsFullAccessResult.Success Then

                    retItem.Finalise(comUser, Nothing, roleIsFullAccessResult.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return retItem
                End If

                If GeneralHelpers.IsEmpty(roleIsFullAccessResult.Data) Then

                    retItem.Finalise(comUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)

                    Return retItem
                End If

                ' Row permission is checked for the given ClientID, which may be Nothing.
                Dim rowSecurityResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                If Not rowSecurityResult.Success Then

                    retItem.Finalise(comUser, Nothing, rowSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)

                    Return retItem
                End If

                If GeneralHelpers.IsEmpty(rowSecurityResult.Data) Then

                    retItem.Finalise(comUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)

                    Return retItem
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim changeLogHelper As New ChangeLogHelper(isInsert, False, False)

            Dim currentItem As CacheItem = Nothing
            ' These two stay Nothing and are passed unchanged to the change-log save.
            Dim oidChangeClientID As Integer? = Nothing
            Dim changeClientDescription As String = Nothing
            Dim oidTaxReturnID As Integer? = Nothing
            Dim oidNonUSSelfEmploymentYNAnswerID As Integer? = Nothing

            If hasChangeLog Then

                If isInsert Then

                    ' Loads the stored values so Compare can detect differences; a failed read
                    ' aborts the save.
                    currentItem = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.Get(TaxReturnID, WebUID)

                    If Not currentItem.Success Then

                        retItem.Finalise(Nothing, Nothing, currentItem.ExtendedErrorMessage, Nothing, Nothing, False)

                        Return retItem
                    End If

                    ' With no existing row, the old values stay Nothing when they are compared.
                    If GeneralHelpers.IsNotEmpty(currentItem.Data) Then

                        oidTaxReturnID = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)

                        oidNonUSSelfEmploymentYNAnswerID = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.NONUSSELFEMPLOYMENTYNANSWERID)

                    End If


                End If

                changeLogHelper.Compare("TaxReturnID", TaxReturnID, oidTaxReturnID, Nothing, Nothing, False)
                ' Display names come from a YNAnswer lookup for the new and old IDs; SafeRows with
                ' the null-conditional operator gives Nothing when no row is found.
                changeLogHelper.Compare("Non-US Self-Employment Income?", NonUSSelfEmploymentYNAnswerID, oidNonUSSelfEmploymentYNAnswerID, If(NonUSSelfEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSSelfEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oidNonUSSelfEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oidNonUSSelfEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            End If

            Dim MyConn As New Connection
            Dim MySqlCmd As SqlClient.SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks

            Try

                If Not MyConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(MyConn.ConnectionError)
                End If

                MySqlCmd = New SqlClient.SqlCommand With {
                    .Connection = MyConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_NonUSSelfEmployment),
                    .CommandText = retItem.ProcName
                }

                MySqlCmd.Parameters.AddRange(m_Params.ToArray)
                MySqlCmd.ExecuteNonQuery()

                ' A null output means the procedure did not return an ID; raising an exception
                ' lets Finalise record the failure.
                If MySqlCmd.Parameters.Item("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                End If

                retItem.ReturnValue = DirectCast(MySqlCmd.Parameters.Item("@TaxReturnID").Value, Integer?)

                ' Only non-web callers record a cache expiry for the save procedure.
                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_NonUSSelfEmployment)
                End If

                retItem.Finalise(comUser, startTime, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException

                retItem.Finalise(comUser, startTime, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception

                retItem.Finalise(comUser, startTime, Nothing, ex, Nothing, False)

            Finally
                ' Runs whether or not the save succeeded, and before the record is re-read below.
                CacheExpiry.ExpireSaveRelatedCache()

                ' A change-log entry is written only when logging is on, the save succeeded and
                ' Compare found differences.
                If hasChangeLog AndAlso retItem.Success AndAlso changeLogHelper.HasChanges Then

                    ' The record is re-read after saving to get TAXRETURNFULLNAME for the log
                    ' description.
                    Dim newTaxReturnItem As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.Get(retItem.ReturnValue, WebUID)

					RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isInsert, 2, 1), changeLogHelper.ChangeText, retItem.ReturnValue, GeneralHelpers.SafeRows(newTaxReturnItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), oidChangeClientID, changeClientDescription, Enums.DBChangeLogKey.TaxReturn_NonUSSelfEmployment, WebUID, Nothing, Nothing)

				End If

                If MyConn IsNot Nothing Then
                    MyConn.CloseConn()
                End If

                MyConn.Dispose()

            End Try

            Return retItem


        Finally

            ' Runs on every exit, including early permission failures that occur before the show
            ' hook.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class
End Namespace
