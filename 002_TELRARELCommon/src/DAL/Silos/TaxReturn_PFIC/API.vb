Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_PFIC

''' <summary>
''' Read and save access for the TaxReturn_PFIC record. Reads go through an in-memory list of cached
''' query results held by this instance, and saves run the save procedure after optional security
''' and change-log steps.
''' </summary>
Public Class API

    ''' <summary>
    ''' Server, database, user name and password passed to Framework.Connection.OpenConn on every
    ''' read and save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. The blocking collection is backed by a queue by
    ''' default, so items taken from the front and added back go to the end.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TaxReturn_PFIC"

    ''' <summary>
    ''' True only when exactly one cached item has the given CacheItemID. No match and duplicate IDs
    ''' both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem for the tax return, reusing an unexpired cached result when one matches.
    ''' Otherwise it runs usp_GetTaxReturn_PFIC and caches the rows. Failures come back inside the
    ''' item through Finalise rather than as exceptions.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = nothing,
                    Optional ByVal WebUID As Integer? = Nothing) As CacheItem

		' Starts as a blank item. It is swapped for a cached item when one matches, so later
		' checks on MasterData tell a cache hit from a miss.
		Dim newItem As New CacheItem(TaxReturnID)
		newItem.ProcName = "usp_GetTaxReturn_PFIC"
		newItem.RootName = "TaxReturn_PFIC"
		newItem.RootDisplayName= "TDO"
		Dim compositeUserName As String = nothing

		' Updated on every call, including calls later refused by the security check.
		Helpers.RENNONOR.LastActivityDateTime = Date.Now()

		Try

            ' When row security is on, a call with no WebUID returns a finalised item at once,
            ' with no cache lookup and no query.
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                newItem.Finalise(Nothing, Nothing, Nothing, Nothing,,true)
                Return newItem
            Else
                ' Only web calls look up the user. The composite user name goes into every later
                ' Finalise call, and a failed lookup returns the lookup's error message.
                If WebUID.HasValue Then
                        Dim itm As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If Not itm.Success Then
                            newItem.Finalise(compositeUserName, Nothing, itm.ExtendedErrorMessage,,,false)
                            Return newItem
                        End If
                        compositeUserName = itm.Data.Rows(0).Field(Of String)(silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

			'delete all items with cache expired...
			For n = 1 To CacheItemList.Count
				' Runs once per item counted at the start. Each item is taken from the front and
				' re-added only if its ExpiryDateTime is still in the future, so each expired item
				' is dropped once.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			'find first matching item...
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					' Items are visited latest expiry first, so the freshest match wins.
					' ExactMatch on TaxReturnID means Get(5) reuses an item cached for 5, not one
					' cached with no ID.
					If item.IsMaxRows Then
						If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)  Then
							newItem = item
							Exit For
						End If
					Else
						If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)  Then
							newItem = item
							Exit For
						End If
					End If
			Next
			' No cached match was found, so the data is queried. Timeout, expiry minutes and the
			' row cap are all read from the settings for this procedure.
			If newItem.MasterData Is Nothing Then
				' Tick count of the current time, used as the identifier that CacheExists looks
				' up.
				newItem.CacheItemID = Date.Now.Ticks
				newItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_PFIC)
				newItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_PFIC)
				newItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_PFIC)
				Dim conn As New Framework.Connection()
				Dim procCmd As SqlCommand
				Dim da As New SqlDataAdapter()
				Dim dt As New DataTable()
				Dim stpTicks As Long = Date.Now.Ticks
				Dim cnt As Integer

				' Parameters keeps a copy of the SQL parameters on the item before they are
				' attached to the command below.
				newItem.Parameters = newItem.SQLParameters
				Try
					Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(conn.ConnectionError)
					End If

                    procCmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}
                    procCmd.Parameters.AddRange(newItem.SQLParameters.ToArray())
                    da.SelectCommand = procCmd
                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' Fill runs. EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    cnt = dt.Rows.Count
                    ' Truncates oversized results. For example, with MaxRows 500 and 620 rows
                    ' returned, IsMaxRows becomes True and the first 500 rows are kept.
                    If cnt > newItem.MaxRows Then
                        newItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable()
                    End If
                    newItem.MasterData = dt
                    ' Only a fill that completed is cached. Any exception jumps to the handlers
                    ' before this Add, so failed results are never reused.
                    CacheItemList.Add(newItem)
                    newItem.Finalise(compositeUserName, stpTicks,,,,false)

                Catch ex As SqlException
                    ' A SqlException and other exceptions go into different argument slots of
                    ' Finalise.
                    newItem.Finalise(compositeUserName, stpTicks,, , ex,false)
                Catch ex As Exception
                    newItem.Finalise(compositeUserName, stpTicks, , ex, ,false)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed query returns here, skipping the max-rows handler and ApplyLinq.
                If newItem.Success = False Then
                    Return newItem
                End If
            End If

            ' Runs for a fresh truncated result and also for a cached one, because IsMaxRows is
            ' stored on the item.
            If newItem.IsMaxRows Then
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
            End If

            ' The returned value is whatever ApplyLinq produces for this WebUID from the matched
            ' or new item.
            Return newItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early security returns, although the hourglass is
            ' only shown on a cache miss.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
End Function

    ''' <summary>
    ''' Saves the PFIC answers through usp_SaveTaxReturn_PFIC and returns a ProcResult. Its
    ''' ReturnValue is the TaxReturnID the procedure writes back.
    ''' </summary>
    Public Function Save(PFICYNAnswerID As Integer?, TaxReturnID As Integer?, WebUID As Integer?, PFICCriteriaYNAnswerID As Integer?, PFICStatementYNAnswerID As Integer?, Optional ByVal ClientID As integer? = Nothing) As Framework.ProcResult

        Dim params As New List(Of SqlParameter)
        Dim compositeUserName As String = Nothing
        ' A supplied TaxReturnID marks an edit. Without one the save is treated as an insert, both
        ' for the change log and for the log type 1 or 2 written later.
        Dim isEdit As Boolean = TaxReturnID.HasValue
        ' Starts from the global setting. In web mode it is replaced by the user's own
        ' HASCHANGELOG value.
        Dim hasChangeLog As Boolean =  Helpers.RENNONOR.HasChangeLog

        Helpers.RENNONOR.LastActivityDateTime = Date.Now()

        Try

            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PFICYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PFICYNAnswerID))
			' InputOutput so the procedure can return the saved ID in the same parameter. It is
			' read back after ExecuteNonQuery.
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PFICCriteriaYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PFICCriteriaYNAnswerID))
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PFICStatementYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PFICStatementYNAnswerID))

			Dim procResult As New Framework.ProcResult() With {
				.ProcName = "usp_SaveTaxReturn_PFIC",
				.RootName= "TaxReturn_PFIC",
				.Parameters = params,
				.ProcType = DAL.Constants.Enums.ProcType.SAVE
			}

            ' Same row-security rule as Get: with row security on and no WebUID, nothing is
            ' written.
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing,,true)
                Return procResult
            Else
                'only check security for web mode
                If WebUID.HasValue Then
                        ' The web checks run in order: the user lookup, the role full-access
                        ' lookup for this user's role, then the row-security lookup for ClientID.
                        ' Any failure or empty result returns before the hourglass, the change log
                        ' or the database write.
                        Dim itm As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If Not itm.Success Then
                            procResult.Finalise(compositeUserName, Nothing, itm.ExtendedErrorMessage,,,false)
                            Return procResult
                        End If
                        compositeUserName = itm.Data.Rows(0).Field(Of String)(silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' Each of these fields is read from the first row of the user lookup.
                        hasChangeLog = itm.Data.Rows(0).Field(Of Boolean)(silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                        itm = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, itm.Data.Rows(0).Field(Of Integer)(silos.DBUser_DALSecurity.Fields.USERROLEID))
                        If Not itm.Success Then
                            procResult.Finalise(compositeUserName, Nothing, itm.ExtendedErrorMessage,,,false)
                            Return procResult
                        End If
                        If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(itm.Data) Then
                            procResult.Finalise(compositeUserName, Nothing, $"The current user does not have role security permission to edit this data",,,false)
                            Return procResult
                        End If
                        itm = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                        If Not itm.Success Then
                            procResult.Finalise(compositeUserName, Nothing, itm.ExtendedErrorMessage,,,false)
                            Return procResult
                        End If
                        If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(itm.Data) Then
                            procResult.Finalise(compositeUserName, Nothing, $"The current user does not have row security permission to edit this data",,,false)
                            Return procResult
                        End If
                End If
            End If

                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
			' Told whether this is an edit. It collects one comparison per field and reports
			' through HasChanges and ChangeText.
			Dim changeLog As New DAL.Helpers.ChangeLogHelper(isEdit, False, False)

			Dim itm_TaxReturn_PFIC As       CacheItem = Nothing
					Dim changeLogParentID As      Integer?                    = Nothing
					Dim changeLogParentName As      String                    = Nothing
					Dim oldPFICYNAnswerID As      Integer?                    = Nothing
					Dim oldTaxReturnID As         Integer?                    = Nothing
					Dim oldPFICCriteriaYNAnswerID As      Integer?                    = Nothing
					Dim oldPFICStatementYNAnswerID As      Integer?                    = Nothing
			' Without a change log, the old values and the name lookups are skipped entirely.
			If hasChangeLog Then

					If isEdit Then
						itm_TaxReturn_PFIC = Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.Get(TaxReturnID, WebUID) 'get the old document header
						If Not itm_TaxReturn_PFIC.Success Then
							procResult.Finalise(Nothing, Nothing,  itm_TaxReturn_PFIC.ExtendedErrorMessage,,,false)
							Return procResult
						End If
						' If the old row cannot be read, the save stops with its error. If the row
						' is empty, the old values stay Nothing and each field compares as new.
						If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(itm_TaxReturn_PFIC.Data) Then
							oldPFICYNAnswerID = itm_TaxReturn_PFIC.Data.Rows(0).Field(Of Integer?)(Fields.PFICYNANSWERID)
							oldTaxReturnID = itm_TaxReturn_PFIC.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
							oldPFICCriteriaYNAnswerID = itm_TaxReturn_PFIC.Data.Rows(0).Field(Of Integer?)(Fields.PFICCRITERIAYNANSWERID)
							oldPFICStatementYNAnswerID = itm_TaxReturn_PFIC.Data.Rows(0).Field(Of Integer?)(Fields.PFICSTATEMENTYNANSWERID)
						End If
					End If

					' Besides the IDs, the display names of the new and old YN answers are looked
					' up. SafeRows with ?. gives Nothing when an ID is missing or has no row, and
					' the same pattern is used for the next two answer fields.
					changeLog.Compare(Of Integer?)("PFIC Accounts?", PFICYNAnswerID, oldPFICYNAnswerID,If(PFICYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, PFICYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing),If(oldPFICYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldPFICYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
					' Passes no display names, so only the raw IDs are compared.
					changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
					changeLog.Compare(Of Integer?)("PFIC Criteria Met?", PFICCriteriaYNAnswerID, oldPFICCriteriaYNAnswerID,If(PFICCriteriaYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, PFICCriteriaYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing),If(oldPFICCriteriaYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldPFICCriteriaYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
					changeLog.Compare(Of Integer?)("PFIC Statements Uploaded?", PFICStatementYNAnswerID, oldPFICStatementYNAnswerID,If(PFICStatementYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, PFICStatementYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing),If(oldPFICStatementYNAnswerID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldPFICStatementYNAnswerID, False,WebUID).Data,0)?.Field(Of String)(silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)

			End If

			Dim conn As New Framework.Connection()
			Dim procCmd As SqlCommand
			Dim stpTicks As Long = Date.Now.Ticks

			Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					Throw New Exception(conn.ConnectionError)
				End If
                procCmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_PFIC), .CommandText = procResult.ProcName}
                procCmd.Parameters.AddRange(params.ToArray())
                procCmd.ExecuteNonQuery()
				' If the procedure leaves TaxReturnID as DBNull, the save is reported as a failure
				' through the Exception handler, even though the command ran.
				If procCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
					Throw New Exception($"No value was returned for TaxReturnID")
				End If
				' The saved ID is later used to read the saved row back for the change log.
				procResult.ReturnValue = CType(procCmd.Parameters("@TaxReturnID").Value, Integer?)
                ' Only non-web mode records a cache-expiry save for this procedure.
                If Helpers.RENNONOR.IsWeb = False Then
                    Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_PFIC)
                End If
                procResult.Finalise(compositeUserName, stpTicks,,,,false)

            Catch ex As SqlException
                procResult.Finalise(compositeUserName, stpTicks,,, ex,false)
            Catch ex As Exception
                procResult.Finalise(compositeUserName, stpTicks, ,ex,,false)
            Finally

                ' Called in Finally, so related cache expiry runs whether the save succeeded or
                ' failed.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The log is written only after a successful save with at least one changed field.
                ' It reads the saved row back to get TAXRETURNFULLNAME, and the parent ID and name
                ' stay Nothing.
                If hasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then
                    Dim savedItem As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.Get(procResult.ReturnValue,WebUID)
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                          (If (isEdit, 2, 1)),
                                                          changeLog.ChangeText,
                                                          procResult.ReturnValue,
                                                          TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(savedItem.Data,0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                          changeLogParentID,
                                                          changeLogParentName,
                                                          Constants.Enums.DBChangeLogKey.TaxReturn_PFIC,
                                                          WebUID,
                                                          Nothing,
                                                          Nothing)
                End If

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return procResult

        Finally
            ' Hides the hourglass on every exit, including the early security returns, which
            ' happen before the hourglass is shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class

End Namespace
