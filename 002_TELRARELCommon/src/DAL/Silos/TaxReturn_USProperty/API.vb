' Reads and saves the US property section of a tax return through two stored procedures, and keeps
' fetched results in a per-instance cache. Get checks row security and resolves the caller's
' composite user name. It then drops expired entries from the shared BlockingCollection and reuses
' the newest matching entry; otherwise it runs usp_GetTaxReturn_USProperty, trims the rows to the
' configured limit and caches the result. Save runs role and row permission checks, optionally
' reads current values through Get to build change-log text, runs usp_SaveTaxReturn_USProperty and
' reads the id back. On every path the hide-hourglass callback runs in an outer Finally.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_USProperty
	Public Class API
		''' <summary>
		''' Set once in the constructor and used to open a fresh connection for each fetch or save.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID; no match or duplicates
		''' give False. Expired entries still count, since pruning happens only inside Get.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Shared by all Get calls on this instance. Entries are added only after a successful Fill
		''' and removed only by the expiry pruning in Get.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxReturn_USProperty"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' Returns the cached or freshly loaded rows for a TaxReturnID, passed through ApplyLinq
		''' with the WebUID. A failed item is returned unchanged, so callers must check Success.
		''' </summary>
		Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
			' Starts from a new item built from TaxReturnID, whose SQLParameters feed the
			' procedure. It is replaced wholesale if a cached match is found.
			Dim cc As New CacheItem(TaxReturnID)

			cc.ProcName = "usp_GetTaxReturn_USProperty"
			cc.RootName = "TaxReturn_USProperty"
			cc.RootDisplayName = "TDO"
			Dim CompositeUserName As String = Nothing

			' Updated on every call, including the early returns below.
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
                ' With row security on, a call without WebUID is finalised with the last flag set
                ' and returned without touching the cache or database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cc
                End If

                If WebUID.HasValue Then
					' A failed user lookup passes its ExtendedErrorMessage to the caller and stops
					' here.
					Dim ciDBUser_DALSecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not ciDBUser_DALSecurity.Success Then
						cc.Finalise(Nothing, Nothing, ciDBUser_DALSecurity.ExtendedErrorMessage)
						Return cc
					End If

					' Relies on a successful lookup having at least one row. The name is later
					' handed to Finalise.
					CompositeUserName = ciDBUser_DALsecurity.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

				End If

				' Pruning pass that runs Count times, as measured at the start. Each pass takes
				' one item and re-adds it only if it has not expired. With the default queue
				' ordering every item is visited once; for example, 3 entries with 1 expired leave
				' 2.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Newest expiry first, so the freshest match wins. An entry is reused only when
				' ExactMatch holds for its TaxReturnID and the requested one, whether or not it
				' was truncated.
				For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
					If item.IsMaxRows Then
						If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then
							Continue For
						End If
					Else
						If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then
							Continue For
						End If
                    End If

                    ' A reused entry already has MasterData, so the fetch block below is skipped.
                    cc = item
					Exit For
				Next

				' MasterData is still Nothing only when no cached entry matched.
				If cc.MasterData Is Nothing Then
					' The tick count becomes the id that CacheExists looks up.
					cc.CacheItemID = DateTime.Now.Ticks
					' Timeout, cache lifetime and row limit all come from per-procedure settings
					' in DataLayer.
					cc.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USProperty)
					cc.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USProperty)
					cc.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USProperty)

					Dim db As New Connection
					Dim cmd As SqlCommand
					Dim da As SqlDataAdapter = New SqlDataAdapter
					Dim dt As DataTable = New DataTable
					Dim procStartTickCount As Long = DateTime.Now.Ticks
					' Records the same parameter list that is attached to the command below.
					cc.Parameters = cc.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open becomes an exception, so the general Catch finalises with
						' the connection error text.
						If Not db.OpenConn(_appDBCredentials.Server, _appDBCredentials.Database, _appDBCredentials.UserName, _appDBCredentials.Password) Then Throw New Exception(db.ConnectionError)

						cmd = New SqlCommand With {
					.Connection = db.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = cc.QueryTimeout,
					.CommandText = cc.ProcName
				}

						cmd.Parameters.AddRange(cc.SQLParameters.ToArray)
						da.SelectCommand = cmd
						' BeginLoadData and EndLoadData suspend notifications, index upkeep and
						' constraint checks while Fill loads the rows.
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim fetchedRows As Integer = dt.Rows.Count
						' Example: with MaxRows 500 and 750 rows fetched, IsMaxRows becomes True
						' and only the first 500 rows are kept. With MaxRows 0 and any rows,
						' CopyToDataTable gets an empty sequence and throws, which the general
						' Catch finalises as a failure.
						If fetchedRows > cc.MaxRows Then
							cc.IsMaxRows = True
							dt = dt.AsEnumerable.Take(cc.MaxRows).CopyToDataTable()
						End If

						cc.MasterData = dt
						' Added before Finalise, so only a completed fill is ever cached.
						CacheItemList.Add(cc)

						cc.Finalise(CompositeUserName, procStartTickCount)
					Catch sqlex As SqlException
						' A SqlException goes in Finalise's fifth argument slot, and any other
						' exception in the fourth.
						cc.Finalise(CompositeUserName, procStartTickCount, , , sqlex)
					Catch ex As Exception
						cc.Finalise(CompositeUserName, procStartTickCount, , ex)
					Finally
						' Runs on success and failure alike, so the connection is closed and the
						' adapter released either way.
						If db IsNot Nothing Then db.CloseConn()
						db.Dispose()
						da.Dispose()
					End Try

					' A failed fetch skips the max-rows handler and ApplyLinq.
					If Not cc.Success Then Return cc

				End If

				' The handler fires for truncated results whether they were fetched now or reused
				' from the cache.
				If cc.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cc)

				' ApplyLinq produces the returned item from cc, which may be the instance already
				' held in CacheItemList.
				Return cc.ApplyLinq(WebUID)

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' Sends every field of the section to the save procedure. A TaxReturnID of Nothing makes
		''' HasData False, which changes the change-log handling. ClientID is used only for the
		''' row-security check. ReturnValue holds the id the procedure hands back.
		''' </summary>
		Public Function Save(ByVal TaxReturnID As Integer?, ByVal USPropertyEnergySavingText As String, ByVal USPropertyEnergySavingYNAnswerID As Integer?, ByVal USPropertyFTBYNAnswerID As Integer?, ByVal USPropertyPurchaseMonth As Integer?, ByVal USPropertyPurchaseYear As Integer?, ByVal USPropertyYNAnswerID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
            Dim params As List(Of SqlParameter) = New List(Of SqlParameter)

            Dim CompositeUserName As String = Nothing
            Dim HasData As Boolean = TaxReturnID.HasValue
            ' Default taken from RENNONOR; when a WebUID is given it is overwritten with that
            ' user's own flag.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' InputOutput so the procedure can return the id; it is read back as
                ' "@TaxReturnID" after execution.
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.InputOutput, TaxReturnID))
                params.Add(ParameterHelper.CreateParameter("USPropertyEnergySavingText", Global.System.Data.SqlDbType.VarChar, Global.System.Data.ParameterDirection.Input, USPropertyEnergySavingText))
                params.Add(ParameterHelper.CreateParameter("USPropertyEnergySavingYNAnswerID", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, USPropertyEnergySavingYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("USPropertyFTBYNAnswerID", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, USPropertyFTBYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("USPropertyPurchaseMonth", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, USPropertyPurchaseMonth))
                params.Add(ParameterHelper.CreateParameter("USPropertyPurchaseYear", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, USPropertyPurchaseYear))
                params.Add(ParameterHelper.CreateParameter("USPropertyYNAnswerID", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, USPropertyYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("WebUID", Global.System.Data.SqlDbType.Int, Global.System.Data.ParameterDirection.Input, WebUID))
                Dim proc = New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_USProperty",
                    .RootName = "TaxReturn_USProperty",
                    .Parameters = params,
                    .ProcType = ProcType.SAVE
                }

                ' Same guard as Get: with row security on and no WebUID, nothing is saved.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    proc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return proc
                End If

                If WebUID.HasValue Then
                    Dim ciDBUser_DALSecurity As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not ciDBUser_DALSecurity.Success Then
                        proc.Finalise(CompositeUserName, , ciDBUser_DALSecurity.ExtendedErrorMessage)
                        Return proc
                    End If

                    CompositeUserName = ciDBUser_DALsecurity.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = ciDBUser_DALsecurity.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check: the lookup takes 561 and the user's role id, and an empty result
                    ' means the user lacks edit rights.
                    ciDBUser_DALSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ciDBUser_DALSecurity.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    If Not ciDBUser_DALSecurity.Success Then
                        proc.Finalise(CompositeUserName, , ciDBUser_DALSecurity.ExtendedErrorMessage)
                        Return proc
                    End If

                    If IsEmpty(ciDBUser_DALSecurity.Data) Then
                        proc.Finalise(CompositeUserName, , "The current user does not have role security permission to edit this data")
                        Return proc
                    End If

                    ' Row check for the given ClientID and WebUID; an empty result denies the
                    ' save.
                    ciDBUser_DALSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not ciDBUser_DALSecurity.Success Then
                        proc.Finalise(CompositeUserName, , ciDBUser_DALSecurity.ExtendedErrorMessage)
                        Return proc
                    End If

                    If IsEmpty(ciDBUser_DALSecurity.Data) Then
                        proc.Finalise(CompositeUserName, , "The current user does not have row security permission to edit this data")
                        Return proc
                    End If

                End If
                ' The hourglass is shown only once every permission check has passed; the outer
                ' Finally hides it.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim ChangeLogHelper As ChangeLogHelper = New ChangeLogHelper(HasData, False, False)

                Dim ciExisting As CacheItem = Nothing
                Dim oldTaxReturnID As Integer? = Nothing
                Dim oldUSPropertyEnergySavingText As String = Nothing
                Dim oldUSPropertyEnergySavingYNAnswerID As Integer? = Nothing
                Dim oldUSPropertyFTBYNAnswerID As Integer? = Nothing
                Dim oldUSPropertyPurchaseMonth As Integer? = Nothing
                Dim oldUSPropertyPurchaseYear As Integer? = Nothing
                Dim oldUSPropertyYNAnswerID As Integer? = Nothing
                ' Old values are loaded only when change logging is on and an id was supplied. For
                ' an insert they stay Nothing, so each supplied new value is compared against
                ' Nothing.
                If HasChangeLog Then
                    If HasData Then
                        ' Goes through the DataLayer's instance of this silo, so the old values
                        ' may come from its cache rather than a fresh query.
                        ciExisting = RENNONOR.DataLayer.TaxReturn_USProperty.Get(TaxReturnID, WebUID)
                        If Not ciExisting.Success Then
                            proc.Finalise(, , ciExisting.ExtendedErrorMessage)
                            Return proc
                        End If

                        If IsNotEmpty(ciExisting.Data) Then
                            oldTaxReturnID = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            oldUSPropertyEnergySavingText = ciExisting.Data.Rows(0).Field(Of String)(Fields.USPROPERTYENERGYSAVINGTEXT)
                            oldUSPropertyEnergySavingYNAnswerID = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.USPROPERTYENERGYSAVINGYNANSWERID)
                            oldUSPropertyFTBYNAnswerID = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.USPROPERTYFTBYNANSWERID)
                            oldUSPropertyPurchaseMonth = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.USPROPERTYPURCHASEMONTH)
                            oldUSPropertyPurchaseYear = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.USPROPERTYPURCHASEYEAR)
                            oldUSPropertyYNAnswerID = ciExisting.Data.Rows(0).Field(Of Integer?)(Fields.USPROPERTYYNANSWERID)
                        End If
                    End If

                    ' The labels are display text for the log. Yes/no fields are turned into
                    ' answer names with one YNAnswer lookup per non-null id, and SafeRows(0)?.
                    ' gives Nothing when no row comes back.
                    ChangeLogHelper.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
                    ChangeLogHelper.Compare("Energy Saving Notes", USPropertyEnergySavingText, oldUSPropertyEnergySavingText, Nothing, Nothing, False)
                    ChangeLogHelper.Compare("Energy Saving Improvements?", USPropertyEnergySavingYNAnswerID, oldUSPropertyEnergySavingYNAnswerID, If(Not USPropertyEnergySavingYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, USPropertyEnergySavingYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(Not oldUSPropertyEnergySavingYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, oldUSPropertyEnergySavingYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                    ChangeLogHelper.Compare("First Time Home Buyer Credit?", USPropertyFTBYNAnswerID, oldUSPropertyFTBYNAnswerID, If(Not USPropertyFTBYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, USPropertyFTBYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(Not oldUSPropertyFTBYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, oldUSPropertyFTBYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                    ChangeLogHelper.Compare("Purchase Date", USPropertyPurchaseMonth, oldUSPropertyPurchaseMonth, Nothing, Nothing, False)
                    ChangeLogHelper.Compare("Purchase Year", USPropertyPurchaseYear, oldUSPropertyPurchaseYear, Nothing, Nothing, False)
                    ChangeLogHelper.Compare("US Property Owner?", USPropertyYNAnswerID, oldUSPropertyYNAnswerID, If(Not USPropertyYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, USPropertyYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(Not oldUSPropertyYNAnswerID.HasValue, Nothing, RENNONOR.DataLayer.YNAnswer.Get(False, oldUSPropertyYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                End If

                Dim sqldb = New Connection
                Dim procStartTickCount As Long = DateTime.Now.Ticks

                Try
                    If Not sqldb.OpenConn(_appDBCredentials.Server, _appDBCredentials.Database, _appDBCredentials.UserName, _appDBCredentials.Password) Then Throw New Exception(sqldb.ConnectionError)
                    ' Uses the timeout configured for the save procedure rather than the fetch
                    ' timeout.
                    Dim cmd As New SqlCommand With {.Connection = sqldb.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USProperty), .CommandText = proc.ProcName}
                    cmd.Parameters.AddRange(params.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A DBNull output is raised as an exception, so the general Catch finalises
                    ' the result as a failure.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        proc.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)
                    End If
                    ' Processes that are not web record a web cache expiry for this procedure
                    ' after a successful execution.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USProperty)
                    proc.Finalise(CompositeUserName, procStartTickCount)
                Catch sqlex As SqlException
                    proc.Finalise(CompositeUserName, procStartTickCount, , , sqlex)
                Catch ex As Exception
                    proc.Finalise(CompositeUserName, procStartTickCount, , ex)
                Finally

                    ' Runs in Finally, so related cache is expired even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' Logs only a successful save with changes. It re-reads the record by the
                    ' returned id to get its full name and passes 2 when an id was supplied,
                    ' otherwise 1.
                    If HasChangeLog AndAlso proc.Success AndAlso ChangeLogHelper.HasChanges Then
                        Dim ciTaxReturn_USProperty As CacheItem = RENNONOR.DataLayer.TaxReturn_USProperty.Get(proc.ReturnValue, WebUID)
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(HasData, 2, 1), ChangeLogHelper.ChangeText, proc.ReturnValue, ciTaxReturn_USProperty.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), Nothing, Nothing, Constants.Enums.DBChangeLogKey.TaxReturn_USProperty, WebUID, Nothing, Nothing)
                    End If

                    ' The connection is closed whether the save succeeded or failed.
                    If sqldb IsNot Nothing Then sqldb.CloseConn()
                    sqldb.Dispose()
                End Try

                ' Returned for both success and failure; callers check Success and ReturnValue.
                Return proc

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
