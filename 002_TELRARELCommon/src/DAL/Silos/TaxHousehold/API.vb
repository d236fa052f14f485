' Wraps the TaxHousehold stored procedures for reading, saving and deleting, and is compiled only
' when the DBUD symbol is not defined. Get serves reads from an in-memory list of CacheItem
' results that every call on one instance shares: it prunes expired entries, matches on
' TaxHouseholdID, and runs usp_GetTaxHousehold only on a miss, then applies per-user LINQ
' filtering. Save and Delete first resolve the caller from WebUID and check role and row
' permissions. They may snapshot the existing record for a change-log entry, then run their
' procedure and expire related caches. All three update the activity time and fire the hourglass
' callbacks around their work.
#If Not DBUD Then
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxHousehold
Public Class API

   ''' <summary>
   ''' Supplied once at construction; every connection opened by Get, Save and Delete uses these
   ''' server, database and login values.
   ''' </summary>
   Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Properties Internal "

   ''' <summary>
   ''' Holds the cached query results that every Get call on this instance reads and rewrites. A
   ''' BlockingCollection is used so that concurrent callers can take and re-add items while pruning
   ''' without extra locking.
   ''' </summary>
   Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "TaxHousehold"

#End Region

#Region " Public Functions Default "

   ''' <summary>
   ''' Counts the cached items whose CacheItemID equals id. It returns True only for exactly one
   ''' match, so zero matches or duplicate IDs both give False.
   ''' </summary>
   Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
         Return ((From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1)
      End Get
   End Property

#End Region

#Region " Sub New "

   Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub

#End Region

#Region " Public Functions Complex "

   ''' <summary>
   ''' Returns household rows, optionally narrowed to one TaxHouseholdID and to what the WebUID user
   ''' may see. A cached result is reused when its TaxHouseholdID matches; otherwise the procedure
   ''' is run and the new result is added to the cache. The returned item comes from ApplyLinq, so
   ''' callers get a per-user view rather than the shared cached object itself.
   ''' </summary>
   Public Function [Get](Optional ByVal TaxHouseholdID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

      ' Starts as a fresh item keyed by the requested ID. If no cached match replaces it, its
      ' MasterData stays Nothing, and that is how the miss is detected further down.
      Dim result As New CacheItem(TaxHouseholdID)
      With result

         .ProcName = "usp_GetTaxHousehold"
         .RootName = "TaxHousehold"
         .RootDisplayName = "TaxHousehold"
         Dim compositeUsername As String = Nothing

         ' Set before any check, so even calls rejected by row security count as activity.
         LastActivityDateTime = Date.Now
         Try
            ' When row security is on, a read without a user ID is finalised straight away and
            ' never touches the cache or the database.
            If IsRowSecurity AndAlso Not WebUID.HasValue Then
               .Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return result
            End If

            If WebUID.HasValue Then
               ' Resolves the caller only to obtain the composite username used when finalising. A
               ' failed lookup is returned as the result, carrying the lookup's extended error
               ' message.
               Dim cacheItem_DBUser As Framework.CacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not cacheItem_DBUser.Success Then
                  .Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               Else
                  ' Assumes a successful user lookup has at least one row; only the first row is
                  ' read.
                  compositeUsername = cacheItem_DBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               End If
            End If

            'Get rid of old items
            For n = 1 To CacheItemList.Count
               ' The loop runs once per item counted at the start, and each pass takes one item
               ' and re-adds it only if it has not yet expired. Example: with three items, one of
               ' them expired, three passes leave the two live items in the list. With the default
               ' queue ordering, the re-added items simply rotate back to the end.
               Dim taken As CacheItem = Nothing
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry is checked first, so when several entries match, the one fetched most
            ' recently wins. Matching looks only at TaxHouseholdID; WebUID is applied later by
            ' ApplyLinq, so one cached result can serve different users.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
               ' Both branches match on TaxHouseholdID alone, so a truncated result and a complete
               ' one are reused under the same condition.
               If cachedItem.IsMaxRows Then
                  'For maxrows we need to request exactly the same parameters
                  If GeneralHelpers.ExactMatch(cachedItem.TaxHouseholdID, TaxHouseholdID) Then
                     result = cachedItem
                     Exit For
                  End If
               Else
                  'If the item is not maxrows then we just need to validate the parameters which were requested initially. Eg: Id
                  If GeneralHelpers.ExactMatch(cachedItem.TaxHouseholdID, TaxHouseholdID) Then
                     result = cachedItem
                     Exit For
                  End If
               End If
            Next

            ' Cache miss: no stored item was substituted, so the data must be fetched now.
            If result.MasterData Is Nothing Then

               ' Using the current tick count as the ID gives each fetched item a distinct,
               ' time-ordered identifier in practice. CacheExists looks items up by this value.
               result.CacheItemID = Date.Now.Ticks
               ' Timeout, expiry and row limit all come from the per-procedure settings for
               ' usp_GetTaxHousehold, so they can differ from other procedures.
               result.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHousehold)
               result.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHousehold)
               result.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHousehold)
               Dim cn As New Connection
               Dim da As New SqlDataAdapter
               Dim dt As New DataTable
               ' Captured before the connection opens, so the timing passed to Finalise includes
               ' the connect time as well as the query.
               Dim queryStart As Long = Date.Now.Ticks
               result.Parameters = result.SQLParameters
               Try
                  ShowDALHourGlass?.Invoke()
                  ' A failed open is turned into an exception, so it is reported through the same
                  ' Finalise path as query errors.
                  If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                  Dim cmd As New SqlCommand
                  With cmd
                     .Connection = cn.Conn
                     .CommandType = CommandType.StoredProcedure
                     .CommandTimeout = result.QueryTimeout
                     .CommandText = result.ProcName
                     .Parameters.AddRange(result.SQLParameters.ToArray)
                  End With
                  da.SelectCommand = cmd
                  ' BeginLoadData and EndLoadData suspend constraint checks and index updates
                  ' while Fill adds the rows.
                  dt.BeginLoadData()
                  da.Fill(dt)
                  dt.EndLoadData()

                  ' Detects a result larger than the configured limit. Example: with MaxRows 500
                  ' and 501 rows returned, IsMaxRows becomes True and only the first 500 rows are
                  ' kept.
                  If dt.Rows.Count > result.MaxRows Then
                     'More data is available, truncate the dataset
                     result.IsMaxRows = True
                     dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
                  End If

                  result.MasterData = dt
                  ' Only successful fetches reach the cache; an exception skips this line, so
                  ' errors are never served from cache later.
                  CacheItemList.Add(result)
                  result.Finalise(compositeUsername, queryStart, Nothing, Nothing, Nothing, False)

               Catch ex As SqlException
                  result.Finalise(compositeUsername, queryStart, Nothing, Nothing, ex, False)
               Catch ex As Exception
                  result.Finalise(compositeUsername, queryStart, Nothing, ex, Nothing, False)
               Finally
                  cn?.CloseConn()
                  cn.Dispose()
                  da.Dispose()
               End Try

               ' A failed fetch returns here, so ApplyLinq and the max-rows handler only ever see
               ' successful data.
               If Not result.Success Then Return result

            End If


            ' Fires for both cached and freshly fetched truncated results, so the caller is told
            ' on every read that more rows exist.
            If result.IsMaxRows Then HandleDALIsMaxRows?.Invoke(result)

            'Now further apply LINQ filters as required by this particular request
            Return result.ApplyLinq(WebUID)


         Finally
            ' Runs on every exit, including the early returns and cache hits, even though the
            ' hourglass was only shown on a cache miss.
            HideDALHourGlass?.Invoke()
         End Try
      End With

   End Function

   ''' <summary>
   ''' Inserts when TaxHouseholdID is Nothing and updates when it has a value; the ID is passed as
   ''' an input-output parameter. The procedure's returned ID ends up in ReturnValue. ClientID is
   ''' used only for the row-security check and is not sent to the procedure.
   ''' </summary>
   Public Function Save(ByVal TaxHouseholdID As Integer?, ByVal TaxReturnID As Integer?, ByVal TSJTypeID As Integer?, ByVal FirstName As String, ByVal LastName As String, ByVal TaxRelationshipID As Integer?, ByVal OtherRelationshipText As String, ByVal HouseholdDays As Integer?, ByVal WebUID As Integer?, ByVal EndDate As Date?, ByVal StartDate As Date?, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlParameter)
      Dim compositeUsername As String = Nothing
      ' A supplied ID marks this call as an edit. That choice drives both the change-log helper
      ' and the Edit versus Add action recorded later.
      Dim isSend As Boolean = TaxHouseholdID.HasValue
      ' The global setting is only the default; when WebUID is given, the user record's
      ' HASCHANGELOG value overrides it.
      Dim useChangeLog As Boolean = HasChangeLog

      LastActivityDateTime = Date.Now
      Try
         params.Add(ParameterHelper.CreateParameter("TaxHouseholdID", SqlDbType.Int, ParameterDirection.InputOutput, TaxHouseholdID))
         params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
         params.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
         params.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
         params.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
         params.Add(ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
         params.Add(ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
         params.Add(ParameterHelper.CreateParameter("HouseholdDays", SqlDbType.Int, ParameterDirection.Input, HouseholdDays))
         params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
         params.Add(ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, EndDate))
         params.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))

         Dim result As New ProcResult With {
            .ProcName = "usp_SaveTaxHousehold",
            .RootName = "TaxHousehold",
            .Parameters = params,
            .ProcType = ProcType.SAVE
         }

         ' As in Get, row security without a user ID stops the call before any permission lookup
         ' or write.
         If IsRowSecurity AndAlso Not WebUID.HasValue Then
            result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return result
         End If

         If WebUID.HasValue Then
            Dim cacheItem_DBUser As Framework.CacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not cacheItem_DBUser.Success Then
               result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
               Return result
            Else
               compositeUsername = cacheItem_DBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               useChangeLog = cacheItem_DBUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

               ' Passes 561 together with the user's role ID to the full-access check. An empty
               ' result means the role may not edit, and the call is refused with a role-security
               ' message.
               cacheItem_DBUser = DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheItem_DBUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
               If Not cacheItem_DBUser.Success Then
                  result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               End If
               If GeneralHelpers.IsEmpty(cacheItem_DBUser.Data) Then
                  result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                  Return result
               End If

               ' Row-level permission is checked against the supplied ClientID. As with the role
               ' check, both a failed lookup and an empty result stop the save before anything is
               ' written.
               cacheItem_DBUser = DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
               If Not cacheItem_DBUser.Success Then
                  result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               End If
               If GeneralHelpers.IsEmpty(cacheItem_DBUser.Data) Then
                  result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                  Return result
               End If
            End If
         End If

         ShowDALHourGlass?.Invoke()

         ' Built before the connection opens, so the old-versus-new comparison happens outside the
         ' database transaction of the save itself.
         Dim cl As New ChangeLogHelper(isSend, False, False)

         Dim i As CacheItem = Nothing

         Dim p_TaxHouseholdID As Integer? = Nothing
         Dim p_TaxReturnID As Integer? = Nothing
         Dim p_Label_TaxReturn As String = Nothing
         Dim p_TSJTypeID As Integer? = Nothing
         Dim p_FirstName As String = Nothing
         Dim p_LastName As String = Nothing
         Dim p_TaxRelationshipID As Integer? = Nothing
         Dim p_OtherRelationshipText As String = Nothing
         Dim p_HouseholdDays As Integer? = Nothing
         Dim p_EndDate As Date? = Nothing
         Dim p_StartDate As Date? = Nothing

         If useChangeLog Then
            If isSend Then
               ' Loads the current record through the read path so that its values can be compared
               ' with the incoming ones. If the record is not found, the previous values stay
               ' Nothing and every supplied field shows as a change.
               i = DataLayer.TaxHousehold.Get(TaxHouseholdID, WebUID)
               If Not i.Success Then
                  result.Finalise(Nothing, Nothing, i.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               End If
               If GeneralHelpers.IsNotEmpty(i.Data) Then
                  p_TaxHouseholdID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXHOUSEHOLDID)
                  p_TaxReturnID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRETURNID)
                  p_TSJTypeID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TSJTYPEID)
                  p_FirstName = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.FIRSTNAME)
                  p_LastName = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.LASTNAME)
                  p_TaxRelationshipID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRELATIONSHIPID)
                  p_OtherRelationshipText = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.OTHERRELATIONSHIPTEXT)
                  p_HouseholdDays = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.HOUSEHOLDDAYS)
                  p_EndDate = i.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.ENDDATE)
                  p_StartDate = i.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.STARTDATE)
               End If
            End If

            cl.Compare("TaxHouseholdID", TaxHouseholdID, p_TaxHouseholdID, Nothing, Nothing, False)
            cl.Compare("TaxReturnID", TaxReturnID, p_TaxReturnID, Nothing, Nothing, False)
            ' ID fields are compared with display names looked up for both the new and old IDs, so
            ' the change text can show readable names. A missing lookup row gives Nothing through
            ' SafeRows.
            cl.Compare("Household Member Of", TSJTypeID, p_TSJTypeID, If(TSJTypeID.HasValue, DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(p_TSJTypeID.HasValue, DataLayer.TSJType.Get(p_TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
            cl.Compare("First Name", FirstName, p_FirstName, Nothing, Nothing, False)
            cl.Compare("Last Name", LastName, p_LastName, Nothing, Nothing, False)
            cl.Compare("Relationship Type", TaxRelationshipID, p_TaxRelationshipID, If(TaxRelationshipID.HasValue, DataLayer.TaxRelationship.Get(TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing), If(p_TaxRelationshipID.HasValue, DataLayer.TaxRelationship.Get(p_TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing), False)
            cl.Compare("Other Relationship", OtherRelationshipText, p_OtherRelationshipText, Nothing, Nothing, False)
            cl.Compare("No of Days", HouseholdDays, p_HouseholdDays, Nothing, Nothing, False)
            ' The two date comparisons pass True as the last argument, unlike every other field.
            cl.Compare("End Date", EndDate, p_EndDate, Nothing, Nothing, True)
            cl.Compare("Start Date", StartDate, p_StartDate, Nothing, Nothing, True)
         End If

         Dim cn As New Connection

         Dim procStart As Long = Date.Now.Ticks
         Try
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
            Dim cmd As New SqlCommand
            With cmd

               .Connection = cn.Conn
               .CommandType = CommandType.StoredProcedure
               ' Unlike Get, the timeout is read directly per call, and there is no row limit or
               ' caching for writes.
               .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxHousehold)
               .CommandText = result.ProcName

               .Parameters.AddRange(params.ToArray)
               .ExecuteNonQuery()

               ' The ID is read back by its @-prefixed name, which relies on ParameterHelper
               ' giving the parameter that name. A NULL result becomes an exception and is
               ' reported through Finalise, and ReturnValue stays unset.
               If .Parameters("@TaxHouseholdID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxHouseholdID")
               result.ReturnValue = DirectCast(.Parameters("@TaxHouseholdID").Value, Integer?)

               'Because this proc has succeeded it means any cached versions we have are now out of date. So we need to expire the cache for this proc for ALL users
               If Not IsWeb Then DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxHousehold)

            End With

            result.Finalise(compositeUsername, procStart, Nothing, Nothing, Nothing, False)
         Catch ex As SqlException
            result.Finalise(compositeUsername, procStart, Nothing, Nothing, ex, False)
         Catch ex As Exception
            result.Finalise(compositeUsername, procStart, Nothing, ex, Nothing, False)
         Finally
            ' Related caches are expired whether the save succeeded or failed.
            CacheExpiry.ExpireSaveRelatedCache()
            ' The log entry is written only after a successful save that actually changed
            ' something. The saved record is re-read by ReturnValue so that a new insert also gets
            ' its tax return label and relationship text.
            If useChangeLog AndAlso result.Success AndAlso cl.HasChanges Then
               Dim c As CacheItem = DataLayer.TaxHousehold.Get(result.ReturnValue, WebUID)
               p_TaxReturnID = c.Data.SafeRows(0)?.Field(Of Integer?)(TaxHousehold.Fields.TAXRETURNID)
               If p_TaxReturnID.HasValue Then p_Label_TaxReturn = DataLayer.TaxReturn_Simple.Get(p_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
               ' Add or Edit is chosen from whether an ID was supplied. The entry is keyed to the
               ' returned TaxHouseholdID and to its tax return.
               DataLayer.ChangeLog.Save(Nothing, If(isSend, ChangeLogAction.Edit, ChangeLogAction.Add), cl.ChangeText, result.ReturnValue, c.Data.SafeRows(0)?.Field(Of String)(TaxHousehold.Fields.COMPOSITERELATIONSHIPTEXT), p_TaxReturnID, p_Label_TaxReturn, Constants.Enums.DBChangeLogKey.TaxHousehold, WebUID, Nothing, Nothing)
            End If
            ' The connection stays open until the change-log work above has run, and is closed on
            ' every path through this Try.
            cn?.CloseConn()
            cn.Dispose()
         End Try

         ' Returned from inside the outer Try, so the hourglass is hidden after the result has
         ' been built.
         Return result

      Finally
         HideDALHourGlass?.Invoke()
      End Try

   End Function

   ''' <summary>
   ''' Deletes one household record with the same permission chain as Save. When change logging is
   ''' on, the record is read first so that its values and label survive in the log after the row is
   ''' gone.
   ''' </summary>
   Public Function Delete(ByVal TaxHouseholdID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlParameter)
      Dim compositeUsername As String = Nothing
      Dim useChangeLog As Boolean = HasChangeLog

      LastActivityDateTime = Date.Now
      Try
         params.Add(ParameterHelper.CreateParameter("TaxHouseholdID", SqlDbType.Int, ParameterDirection.Input, TaxHouseholdID))
         params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

         Dim result As New ProcResult With {
            .ProcName = "usp_DeleteTaxHousehold",
            .RootName = "TaxHousehold",
            .Parameters = params,
            .ProcType = ProcType.DELETE
         }

         If IsRowSecurity AndAlso Not WebUID.HasValue Then
            result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return result
         End If

         If WebUID.HasValue Then
            Dim cacheItem_DBUser As Framework.CacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not cacheItem_DBUser.Success Then
               result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
               Return result
            Else
               compositeUsername = cacheItem_DBUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               useChangeLog = cacheItem_DBUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

               cacheItem_DBUser = DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cacheItem_DBUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
               If Not cacheItem_DBUser.Success Then
                  result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               End If
               If GeneralHelpers.IsEmpty(cacheItem_DBUser.Data) Then
                  result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                  Return result
               End If

               cacheItem_DBUser = DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
               If Not cacheItem_DBUser.Success Then
                  result.Finalise(compositeUsername, Nothing, cacheItem_DBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return result
               End If
               If GeneralHelpers.IsEmpty(cacheItem_DBUser.Data) Then
                  result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                  Return result
               End If
            End If
         End If

         ShowDALHourGlass?.Invoke()

         ' Configured differently from Save's helper; every field below is compared with Nothing
         ' as the new value, so the change text lists the values being removed.
         Dim cl As New ChangeLogHelper(False, True, False)
         Dim i As CacheItem = Nothing

         Dim p_TaxHouseholdID As Integer? = Nothing
         Dim p_TaxReturnID As Integer? = Nothing
         Dim p_Label_TaxReturn As String = Nothing

         Dim p_TSJTypeID As Integer? = Nothing
         Dim p_FirstName As String = Nothing
         Dim p_LastName As String = Nothing
         Dim p_TaxRelationshipID As Integer? = Nothing
         Dim p_OtherRelationshipText As String = Nothing
         Dim p_HouseholdDays As Integer? = Nothing
         Dim p_EndDate As Date? = Nothing
         Dim p_StartDate As Date? = Nothing

         If useChangeLog Then
            ' A failed read aborts the delete, but a successful read that finds no row still lets
            ' the procedure run, just with no log entry.
            i = DataLayer.TaxHousehold.Get(TaxHouseholdID, WebUID)
            If Not i.Success Then
               result.Finalise(Nothing, Nothing, i.ExtendedErrorMessage, Nothing, Nothing, False)
               Return result
            End If
            ' SafeRows tolerates an empty result, so the tax return label can be looked up even
            ' before the emptiness check below.
            p_TaxReturnID = i.Data.SafeRows(0)?.Field(Of Integer?)(TaxHousehold.Fields.TAXRETURNID)
            If p_TaxReturnID.HasValue Then p_Label_TaxReturn = DataLayer.TaxReturn_Simple.Get(p_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            If GeneralHelpers.IsNotEmpty(i.Data) Then
               p_TaxHouseholdID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXHOUSEHOLDID)
               p_TaxReturnID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRETURNID)
               p_TSJTypeID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TSJTYPEID)
               p_FirstName = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.FIRSTNAME)
               p_LastName = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.LASTNAME)
               p_TaxRelationshipID = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRELATIONSHIPID)
               p_OtherRelationshipText = i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.OTHERRELATIONSHIPTEXT)
               p_HouseholdDays = i.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.HOUSEHOLDDAYS)
               p_EndDate = i.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.ENDDATE)
               p_StartDate = i.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.STARTDATE)

               cl.Compare("TaxHouseholdID", Nothing, p_TaxHouseholdID, Nothing, Nothing, False)
               cl.Compare("TaxReturnID", Nothing, p_TaxReturnID, Nothing, Nothing, False)
               ' Only the old ID has its display name looked up, since there is no new value on
               ' delete.
               cl.Compare("Household Member Of", Nothing, p_TSJTypeID, Nothing, If(p_TSJTypeID.HasValue, DataLayer.TSJType.Get(p_TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
               cl.Compare("First Name", Nothing, p_FirstName, Nothing, Nothing, False)
               cl.Compare("Last Name", Nothing, p_LastName, Nothing, Nothing, False)
               cl.Compare("Relationship Type", Nothing, p_TaxRelationshipID, Nothing, If(p_TaxRelationshipID.HasValue, DataLayer.TaxRelationship.Get(p_TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing), False)
               cl.Compare("Other Relationship", Nothing, p_OtherRelationshipText, Nothing, Nothing, False)
               cl.Compare("No of Days", Nothing, p_HouseholdDays, Nothing, Nothing, False)
               cl.Compare("End Date", Nothing, p_EndDate, Nothing, Nothing, True)
               cl.Compare("Start Date", Nothing, p_StartDate, Nothing, Nothing, True)
            End If
         End If

         Dim cn As New Connection

         Dim procStart As Long = Date.Now.Ticks
         Try
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
            Dim cmd As New SqlCommand
            With cmd

               .Connection = cn.Conn
               .CommandType = CommandType.StoredProcedure
               .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxHousehold)
               .CommandText = result.ProcName

               .Parameters.AddRange(params.ToArray)
               ' No output value is checked here; a delete that affects no rows still counts as
               ' success if no exception is raised.
               .ExecuteNonQuery()

               'Because this proc has succeeded it means any cached versions we have are now out of date. So we need to expire the cache for this proc for ALL users
               If Not IsWeb Then DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxHousehold)

               ' The entry is written only when the record existed beforehand, because its
               ' relationship text comes from that prior row. It runs inside the Try, before
               ' Finalise marks success.
               If useChangeLog AndAlso GeneralHelpers.IsNotEmpty(i.Data) Then
                  DataLayer.ChangeLog.Save(Nothing, ChangeLogAction.Delete, cl.ChangeText, p_TaxHouseholdID, i.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.COMPOSITERELATIONSHIPTEXT), p_TaxReturnID, p_Label_TaxReturn, Constants.Enums.DBChangeLogKey.TaxHousehold, WebUID, Nothing, Nothing)
               End If

            End With

            result.Finalise(compositeUsername, procStart, Nothing, Nothing, Nothing, False)
         Catch ex As SqlException
            result.Finalise(compositeUsername, procStart, Nothing, Nothing, ex, False)
         Catch ex As Exception
            result.Finalise(compositeUsername, procStart, Nothing, ex, Nothing, False)
         Finally
            ' Delete-related caches are expired on every outcome, before the connection is closed.
            CacheExpiry.ExpireDeleteRelatedCache()
            cn?.CloseConn()
            cn.Dispose()
         End Try

         Return result

      Finally
         ' Hides the hourglass on every exit, including the early permission returns where it was
         ' never shown.
         HideDALHourGlass?.Invoke()
      End Try

   End Function

#End Region

End Class

End Namespace
#End If
