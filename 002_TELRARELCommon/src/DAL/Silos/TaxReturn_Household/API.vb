' Reads and saves a tax return's household answer through two stored procedures. Get drops expired
' entries from an in-memory list and reuses an entry whose TaxReturnID matches exactly. On a miss
' it runs usp_GetTaxReturn_Household, trims the rows to MaxRows and caches the result, then hands
' it to ApplyLinq with the WebUID. Save checks the caller's user, role and row permissions,
' optionally gathers old and new values for a change log by calling this class's Get, and runs
' usp_SaveTaxReturn_Household. Both methods stop early when row security is on and no WebUID is
' given, and both end by invoking the hide-hourglass callback in an outer Finally.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxReturn_Household

   Public Class API
      ''' <summary>
      ''' Server, database, user name and password for every connection opened by Get and Save.
      ''' </summary>
      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' A thread-safe bag of results shared by every Get call on this instance; Get filters and
      ''' adds entries without any other locking.
      ''' </summary>
      Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "TaxReturn_Household"

      Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            ' True only when exactly one entry has this ID; zero matches or duplicate IDs both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function [Get](Optional TaxReturnID? As Integer = Nothing,
                            Optional WebUID? As Integer = Nothing) As CacheItem

         ' Starts as the miss result; it is replaced by a cached entry if the lookup below finds
         ' one.
         Dim Result = New CacheItem(TaxReturnID)
         Result.ProcName = "usp_GetTaxReturn_Household"
         Result.RootName = "TaxReturn_Household"
         Result.RootDisplayName = "TDO"

         Dim CompositeUsername As String = Nothing

         RENNONOR.LastActivityDateTime = DateTime.Now

         Try

            ' With row security on, a call without a WebUID gets an empty finalised result and
            ' never touches the cache or database.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
               Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return Result
            End If

            If WebUID.HasValue Then
               Dim userCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not userCacheItem.Success Then
                  Result.Finalise(CompositeUsername, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return Result
               End If
               ' Reads the first row only, so the user lookup is taken to return at least one row
               ' when it succeeds.
               CompositeUsername = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'First clean up all stale cache
            For n = 1 To CacheItemList.Count
               ' Takes each entry out once and puts back only unexpired ones; with the default
               ' queue backing, items taken from the front are re-added at the back, so Count
               ' passes visit each original entry once. For example, three entries with one
               ' expired leave two.
               Dim taken As CacheItem = Nothing
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Now see if we have a current cache hit
            For Each item In (From cachedItem In CacheItemList
                              Order By cachedItem.ExpiryDateTime Descending)
               ' Entries are walked newest-expiry first, so among several matches the one expiring
               ' last wins. Both branches accept only an exact TaxReturnID match; WebUID plays no
               ' part in the cache key.
               If item.IsMaxRows Then
                  If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     Continue For
                  End If
                  Result = item
                  Exit For
               Else
                  If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     Result = item
                     Exit For
                  End If
               End If
            Next

            'Was there a cache miss?
            If Result.MasterData Is Nothing Then

               ' The tick count at miss time becomes the ID later checked by CacheExists.
               Result.CacheItemID = DateTime.Now.Ticks
               ' Timeout, expiry minutes and row cap all come from per-procedure settings, looked
               ' up by the same procedure type.
               Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.StoredProcedureTypes.usp_GetTaxReturn_Household)
               Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.StoredProcedureTypes.usp_GetTaxReturn_Household)
               Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.StoredProcedureTypes.usp_GetTaxReturn_Household)

               Dim Conn = New Connection()

               Dim Cmd As SqlCommand
               Dim DataAdpt = New SqlDataAdapter
               Dim DT = New DataTable

               Dim StartTimer As Long = DateTime.Now.Ticks

               ' Stores the parameter list on the result as well as passing it to the command
               ' below.
               Result.Parameters = Result.SQLParameters

               Try

                  ' The callback is optional; the null-conditional call skips it when no handler
                  ' is set.
                  RENNONOR.ShowDALHourGlass?.Invoke

                  If Not Conn.OpenConn(_appDbCredentials.Server,
                                       _appDbCredentials.Database,
                                       _appDbCredentials.UserName,
                                       _appDbCredentials.Password) Then
                     Throw New Exception(Conn.ConnectionError)
                  End If

                  Cmd = New SqlCommand() With {
                     .Connection = Conn.Conn,
                     .CommandType = CommandType.StoredProcedure,
                     .CommandTimeout = Result.QueryTimeout,
                     .CommandText = Result.ProcName}

                  Cmd.Parameters.AddRange(Result.SQLParameters.ToArray)

                  DataAdpt.SelectCommand = Cmd

                  DT.BeginLoadData()
                  DataAdpt.Fill(DT)
                  DT.EndLoadData()

                  Dim RowCount As Integer = DT.Rows.Count

                  ' Caps the table. For example, with MaxRows 500 and 620 rows returned, the first
                  ' 500 are kept and IsMaxRows is set, so later cache hits also carry the flag.
                  If RowCount > Result.MaxRows Then
                     Result.IsMaxRows = True
                     DT = DT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
                  End If

                  Result.MasterData = DT

                  ' Caching happens before Finalise, so the same object is both stored and
                  ' returned; failures are never cached because any exception skips this line.
                  CacheItemList.Add(Result)

                  Result.Finalise(CompositeUsername, StartTimer, Nothing, Nothing, Nothing, False)

               Catch SqlEx As SqlException

                  ' SQL errors and other errors go to different Finalise arguments, and the
                  ' Success check below then returns early.
                  Result.Finalise(CompositeUsername, StartTimer, Nothing, Nothing, SqlEx, False)

               Catch ex As Exception

                  Result.Finalise(CompositeUsername, StartTimer, Nothing, ex, Nothing, False)

               Finally

                  ' The connection and adapter are released whether the fill succeeded or threw.
                  If Conn IsNot Nothing Then
                     Conn.CloseConn()
                  End If
                  Conn.Dispose()
                  DataAdpt.Dispose()

               End Try

               'Was there a failure?
               If Not Result.Success Then Return Result

            End If

            'Handle max rows
            If Result.IsMaxRows Then
               ' Runs for fresh and cached results alike whenever the row cap was hit.
               RENNONOR.HandleDALIsMaxRows?.Invoke(Result)
            End If

            ' The cached item itself is passed on; ApplyLinq gets the WebUID, which the cache
            ' lookup ignored.
            Return Result.ApplyLinq(WebUID)

         Finally
            ' Runs on every exit, including the early returns before the show callback was
            ' invoked.
            RENNONOR.HideDALHourGlass?.Invoke
         End Try

      End Function

      ''' <summary>
      ''' TaxReturnID is both an input and an output; Nothing means insert, and the procedure
      ''' returns the new ID through the same parameter.
      ''' </summary>
      Public Function Save(TaxReturnID? As Integer,
                           HouseholdYNAnswerID? As Integer,
                           WebUID? As Integer,
                           Optional ClientID? As Integer = Nothing) As ProcResult

         Dim Params As New List(Of SqlParameter)
         Dim CompositeUsername As String = Nothing

         Dim WasAdd As Boolean = TaxReturnID Is Nothing
         ' The global change-log setting is only a default; a WebUID replaces it with that user's
         ' own flag.
         Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

         RENNONOR.LastActivityDateTime = DateTime.Now

         Try

            ' The InputOutput direction is what lets the new ID be read back after
            ' ExecuteNonQuery.
            Params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            Params.Add(Helpers.ParameterHelper.CreateParameter("HouseholdYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HouseholdYNAnswerID))
            Params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            'Setup result
            Dim Result = New ProcResult With {
               .ProcName = "usp_SaveTaxReturn_Household",
               .RootName = "TaxReturn_Household",
               .Parameters = Params,
               .ProcType = Enums.ProcType.SAVE}

            ' Same early exit as in Get: with row security on and no WebUID, nothing is saved.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
               Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return Result
            End If


            If WebUID.HasValue Then

               'First check if the calling user has full access on the specified role

               Dim RoleSecurityCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not RoleSecurityCacheItem.Success Then
                  Result.Finalise(CompositeUsername, Nothing, RoleSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return Result
               End If

               CompositeUsername = RoleSecurityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               HasChangeLog = RoleSecurityCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

               ' The role check passes the fixed value 561 and the user's role ID; an empty result
               ' counts as no full access.
               RoleSecurityCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561,
                                                                                          RoleSecurityCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

               If Not RoleSecurityCacheItem.Success Then
                  Result.Finalise(CompositeUsername, Nothing, RoleSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return Result
               End If

               If GeneralHelpers.IsEmpty(RoleSecurityCacheItem.Data) Then
                  Result.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                  Return Result
               End If

               'Now check if the calling user has full access on the records specified row security

               RoleSecurityCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

               ' Row security is checked against ClientID, which is optional and may be Nothing.
               If Not RoleSecurityCacheItem.Success Then
                  Result.Finalise(CompositeUsername, Nothing, RoleSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return Result
               End If

               If GeneralHelpers.IsEmpty(RoleSecurityCacheItem.Data) Then
                  Result.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                  Return Result
               End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke

            Dim ChangeLog As New Helpers.ChangeLogHelper(Not WasAdd, False, False)

            'Extract old values for the main row and any related rows

            Dim RawDataCacheItem As CacheItem = Nothing
            Dim ParentID? As Integer = Nothing
            Dim ParentFullName As String = Nothing
            Dim TaxReturnID_Old? As Integer = Nothing
            Dim HouseholdYNAnswerID_Old? As Integer = Nothing

            ' Old values are needed only when logging; an insert has none, so both old values stay
            ' Nothing and every supplied new value counts as a change.
            If HasChangeLog Then

               If Not WasAdd Then

                  ' Reads the current row through this class's Get, so the cache can supply the
                  ' old values.
                  RawDataCacheItem = RENNONOR.DataLayer.TaxReturn_Household.Get(TaxReturnID, WebUID)
                  If Not RawDataCacheItem.Success Then
                     Result.Finalise(Nothing, Nothing, RawDataCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                     Return Result
                  End If

                  If GeneralHelpers.IsNotEmpty(RawDataCacheItem.Data) Then
                     TaxReturnID_Old = RawDataCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                     HouseholdYNAnswerID_Old = RawDataCacheItem.Data.Rows(0).Field(Of Integer?)(Fields.HOUSEHOLDYNANSWERID)
                  End If

               End If

               ChangeLog.Compare("TaxReturnID", TaxReturnID, TaxReturnID_Old, Nothing, Nothing, False)
               ' Logs the answer's display name, fetched by ID from the YNAnswer lookup for both
               ' the new and old value; a Nothing ID or a missing row gives a Nothing name.
               ChangeLog.Compare("Other Household Outside US?", HouseholdYNAnswerID, HouseholdYNAnswerID_Old, If(HouseholdYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HouseholdYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(HouseholdYNAnswerID_Old.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HouseholdYNAnswerID_Old, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            End If

            Dim Conn = New Connection()
            Dim StartTimer As Long = DateTime.Now.Ticks

            Try

               If Not Conn.OpenConn(_appDbCredentials.Server,
                                    _appDbCredentials.Database,
                                    _appDbCredentials.UserName,
                                    _appDbCredentials.Password) Then
                  Throw New Exception(Conn.ConnectionError)
               End If

               Dim Cmd = New SqlCommand() With {
                  .Connection = Conn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.StoredProcedureTypes.usp_SaveTaxReturn_Household),
                  .CommandText = Result.ProcName}

               Cmd.Parameters.AddRange(Params.ToArray)

               ' The procedure must write an ID back; a DBNull output is turned into an exception
               ' and reported through the general catch.
               Cmd.ExecuteNonQuery()

               ' Check for run time errors
               If Cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                  Throw New Exception("No value was returned for TaxReturnID")
               End If

               ' This is the saved or newly created ID, later used for the change log entry.
               Result.ReturnValue = Cmd.Parameters("@TaxReturnID").Value

               ' Outside the web context, the cache-expiry record for this procedure is updated
               ' after each successful save.
               If Not RENNONOR.IsWeb Then
                  RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.StoredProcedureTypes.usp_SaveTaxReturn_Household)
               End If

               Result.Finalise(CompositeUsername, StartTimer, Nothing, Nothing, Nothing, False)

            Catch SqlEx As SqlException
               Result.Finalise(CompositeUsername, StartTimer, Nothing, Nothing, SqlEx, False)
            Catch ex As Exception
               Result.Finalise(CompositeUsername, StartTimer, Nothing, ex, Nothing, False)
            Finally
               ' Runs on success and on failure, before the change log re-read.
               CacheExpiry.ExpireSaveRelatedCache()
               ' Logs only a successful save that changed something. The record is re-read to get
               ' its full name, and the change type is 1 for an insert and 2 for an update.
               If HasChangeLog AndAlso Result.Success AndAlso ChangeLog.HasChanges Then

                  'Extract current record state in order to log full name
                  Dim CurrentCache = RENNONOR.DataLayer.TaxReturn_Household.Get(Result.ReturnValue, WebUID)

                  'Success - log the changes
                  RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                If(WasAdd, 1, 2),
                                                ChangeLog.ChangeText,
                                                Result.ReturnValue,
                                                GeneralHelpers.SafeRows(CurrentCache.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                ParentID,
                                                ParentFullName,
                                                Enums.DBChangeLogKey.TaxReturn_Household,
                                                WebUID,
                                                Nothing,
                                                Nothing)

               End If
               If Conn IsNot Nothing Then
                  Conn.CloseConn()
               End If
               Conn.Dispose()
            End Try

            ' On every path the caller must check Success; errors are carried in the result rather
            ' than thrown.
            Return Result

         Finally
            ' Runs even on the permission early returns, where the show callback never ran.
            RENNONOR.HideDALHourGlass?.Invoke
         End Try

      End Function

   End Class
End Namespace
