' Reads and saves tax-return state-filing data through stored procedures, and keeps read results
' in an in-memory cache of items keyed by TaxReturnID. A read first checks row security and the
' web user, drops expired cache entries, and then reuses the matching entry with the latest
' expiry. If none matches, it loads rows from the database, capped at a configured maximum, and
' stores them as a new entry. Each read returns a copy made by ApplyLinq, trimmed to the clients
' the user may see, so the shared cached table is left whole. A save checks user, role and row
' permissions, and can compare new values with the stored ones for a change log. It then runs the
' save procedure, expires related caches and writes any change-log entry.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_StateFilingIdentity

   '@CodeFirstGeneratedCode
   Public Class CacheItem
      Inherits Framework.CacheItem

      '@CodeFirstGeneratedCode
      Public Property TaxReturnID As Integer?

      '@CodeFirstGeneratedCode
      Public ReadOnly Property SQLParameters As List(Of SqlParameter)
         Get
            ' The list is rebuilt from the current TaxReturnID on every read, so a later change to
            ' the property shows up in the next list. A null TaxReturnID is passed on to
            ' ParameterHelper as it is.
            Return New List(Of SqlParameter) From {
               ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
         End Get
      End Property

      '@CodeFirstGeneratedCode
      Public ReadOnly Property LinqParameters As List(Of SqlParameter)
         Get
            ' Holds the same parameters as SQLParameters, but in a separate list, so adding to it
            ' does not touch the list SQLParameters returned.
            Dim _result As New List(Of SqlParameter)
            _result.AddRange(SQLParameters)
            Return _result
         End Get
      End Property

      '@CodeFirstGeneratedCode
      Public Sub New()

      End Sub

      '@CodeFirstGeneratedCode
      Public Sub New(ByVal TaxReturnID As Integer?)

         ' The stored TaxReturnID is the key that SQLParameters sends to the procedure and that
         ' the API compares when it looks for a cached entry.
         Me.TaxReturnID = TaxReturnID

      End Sub

      '@CodeFirstGeneratedCode
      Public Overloads Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
         ' The new item copies the cache metadata but gets its own MasterData, so filtering never
         ' changes the table that other callers share.
         Dim _newCache As New CacheItem(TaxReturnID)

         _newCache.CacheItemID = CacheItemID
         _newCache.CacheExpiryMins = CacheExpiryMins
         _newCache.ExpiryDateTime = ExpiryDateTime
         _newCache.ProcName = ProcName
         _newCache.RootName = RootName
         _newCache.RootDisplayName = RootDisplayName
         _newCache.IsMaxRows = IsMaxRows

         'Get all security clientIDs accessible by the webUID
         Dim _clientID_list As New List(Of Integer?)
         ' With a WebUID, the list holds the distinct CLIENTID values from that user's
         ' row-security rows; otherwise it stays empty and is not used.
         If WebUID.HasValue Then
            _clientID_list = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
         End If

         If WebUID.HasValue Then
            Dim _filtered As IEnumerable(Of DataRow)
            Try
               ' A row with a null CLIENTID always passes, and a row with a client ID passes only
               ' if the ID is in the user's list. Example: with the list {5, 7}, rows with
               ' CLIENTID 5, 7 or null are kept and a row with CLIENTID 9 is dropped.
               _filtered = (From row In MasterData
                            Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, _clientID_list.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                            Select row)
            Catch ex As Exception
               Throw New Exception("Linq filtering exception for TaxReturn_StateFilingIdentity", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence. An empty result therefore falls back to
            ' Clone, which gives the same columns with no rows.
            If _filtered IsNot Nothing AndAlso _filtered.Count > 0 Then
               _newCache.MasterData = _filtered.CopyToDataTable()
            Else
               _newCache.MasterData = MasterData.Clone
            End If
         Else
            ' With no WebUID there is no filtering, but the rows are still copied, so the caller
            ' never holds the cached table itself.
            _newCache.MasterData = MasterData.Copy
         End If

         Return _newCache
      End Function

   End Class

   ''' <summary>
   ''' Column names of the result rows. The client filter and the API's save path use them to read
   ''' values by name.
   ''' </summary>
   Public Module Fields
      Public CLIENTID As String = "CLIENTID"
      Public IDENTITYEXPIRYDATE As String = "IDENTITYEXPIRYDATE"
      Public IDENTITYISSUEDATE As String = "IDENTITYISSUEDATE"
      Public IDENTITYISSUINGUSSTATEID As String = "IDENTITYISSUINGUSSTATEID"
      Public IDENTITYNO As String = "IDENTITYNO"
      Public IDENTITYTYPEID As String = "IDENTITYTYPEID"
      Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
      Public SPOUSEIDENTITYEXPIRYDATE As String = "SPOUSEIDENTITYEXPIRYDATE"
      Public SPOUSEIDENTITYISSUEDATE As String = "SPOUSEIDENTITYISSUEDATE"
      Public SPOUSEIDENTITYISSUINGUSSTATEID As String = "SPOUSEIDENTITYISSUINGUSSTATEID"
      Public SPOUSEIDENTITYNO As String = "SPOUSEIDENTITYNO"
      Public SPOUSEIDENTITYTYPEID As String = "SPOUSEIDENTITYTYPEID"
      Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
      Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
      Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
      Public TAXYEAR As String = "TAXYEAR"
      Public VERSIONNO As String = "VERSIONNO"
      Public WINSCREENID As String = "WINSCREENID"
      Public HASSTATEFILINGIDENTITY_ISALLSPOUSE As String = "HASSTATEFILINGIDENTITY_ISALLSPOUSE"
      Public HASSTATEFILINGIDENTITY_ISALLTAXPAYER As String = "HASSTATEFILINGIDENTITY_ISALLTAXPAYER"
   End Module

End Namespace
Namespace DAL.Silos.TaxReturn_StateFiling

   '@CodeFirstGeneratedCode
   Public Class API

      '@CodeFirstGeneratedCode
      Private ReadOnly _appDbCredentials As AppDBCredentials

      '@CodeFirstGeneratedCode
      Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

      '@CodeFirstGeneratedCode
      Friend Property CacheName As String = "TaxReturn_StateFiling"

      '@CodeFirstGeneratedCode
      Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' True only when exactly one item has the given CacheItemID, so both no match and
            ' duplicate IDs give False.
            Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
         End Get
      End Property

      '@CodeFirstGeneratedCode
      Public Sub New(ByVal appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      '@CodeFirstGeneratedCode
      Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

         ' A fresh item with no MasterData. It is either replaced by a cached match below or, if
         ' MasterData is still Nothing, filled from the database.
         Dim _currentCache As New CacheItem(TaxReturnID)
         _currentCache.ProcName = "usp_GetTaxReturn_StateFiling"
         _currentCache.RootName = "TaxReturn_StateFiling"
         _currentCache.RootDisplayName = "TDO"

         Dim _userName As String = Nothing

         RENNONOR.LastActivityDateTime = DateTime.Now

         Try

            'Check row security exists whenever WebUID is specified
            'when cache expired or cache not present the row security will be checked again
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
               ' When row security is on, a read without a WebUID returns at once with no data.
               ' The last Finalise argument is True only on this path.
               _currentCache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return _currentCache
            End If

            If WebUID.HasValue Then
               ' On failure, the user lookup's error message becomes the result. On success, the
               ' first row's composite user name is passed to every later Finalise call.
               Dim _webuser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not _webuser.Success Then
                  _currentCache.Finalise(_userName, Nothing, _webuser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return _currentCache
               Else
                  _userName = _webuser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               End If
            End If

            'Find matching cache
            'First remove any expired cache

            For n = 1 To CacheItemList.Count
               ' Each existing item is taken once and put back only if it has not expired. The
               ' loop count is fixed before the loop starts, and the collection's default queue
               ' order sends re-added items to the back, so no item is checked twice. Example:
               ' with three items whose middle one has expired, two remain afterwards in their old
               ' order.
               Dim taken As CacheItem = Nothing
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Find matching cache
            For Each item As CacheItem In (From _item In CacheItemList Order By _item.ExpiryDateTime Descending)

               ' Both branches match on TaxReturnID alone through ExactMatch, so IsMaxRows does
               ' not change which entry is picked. The first match ends the search.
               If item.IsMaxRows Then
                  'If maxrows then only match parameters
                  If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     _currentCache = item
                     Exit For
                  End If
               Else
                  'If not maxrows then match parameters and LinqParameters
                  If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     _currentCache = item
                     Exit For
                  End If
               End If
            Next

            'If no matching cache then read from the database
            If _currentCache.MasterData Is Nothing Then
               ' The new entry takes its CacheItemID from the current tick count, and its timeout,
               ' expiry and row cap from the DataLayer settings for this procedure.
               _currentCache.CacheItemID = DateTime.Now.Ticks
               _currentCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_StateFiling)
               _currentCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_StateFiling)
               _currentCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_StateFiling)

               Dim _conn As New Connection
               Dim _cmd As SqlCommand
               Dim _sda As New SqlDataAdapter
               Dim _dt As New DataTable
               Dim _start As Long = DateTime.Now.Ticks

               _currentCache.Parameters = _currentCache.SQLParameters

               Try

                  'Show hour glass
                  RENNONOR.ShowDALHourGlass?.Invoke()

                  ' A failed open is raised as an exception so that the Catch below records the
                  ' connection error through Finalise.
                  If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                     Throw New Exception(_conn.ConnectionError)
                  End If

                  _cmd = New SqlCommand() With {.Connection = _conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _currentCache.QueryTimeout, .CommandText = _currentCache.ProcName}
                  _cmd.Parameters.AddRange(_currentCache.SQLParameters.ToArray)
                  _sda.SelectCommand = _cmd

                  ' BeginLoadData and EndLoadData wrap Fill, so notifications, index upkeep and
                  ' constraints are suspended only while rows load.
                  _dt.BeginLoadData()
                  _sda.Fill(_dt)
                  _dt.EndLoadData()

                  Dim _rowCount As Integer = _dt.Rows.Count
                  ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
                  ' first 500 rows are kept. If MaxRows is Nothing, the comparison yields Nothing,
                  ' which If treats as False, so no cap applies.
                  If _rowCount > _currentCache.MaxRows Then
                     _currentCache.IsMaxRows = True
                     _dt = (From row In _dt.AsEnumerable() Take _currentCache.MaxRows.Value).CopyToDataTable
                  End If

                  _currentCache.MasterData = _dt
                  ' Only a fill that raised no exception reaches this line, so a failed read is
                  ' never stored in the cache.
                  CacheItemList.Add(_currentCache)
                  _currentCache.Finalise(_userName, _start, Nothing, Nothing, Nothing, False)

               Catch ex As SqlException
                  _currentCache.Finalise(_userName, _start, Nothing, Nothing, ex, False)
               Catch ex As Exception
                  _currentCache.Finalise(_userName, _start, Nothing, ex, Nothing, False)
               Finally
                  ' Runs whether or not the fill succeeded, so the connection is closed and the
                  ' adapter released on every path.
                  If _conn IsNot Nothing Then _conn.CloseConn()
                  _conn.Dispose()
                  _sda.Dispose()
               End Try

               ' A failed load returns straight away, without calling the max-rows handler or
               ' ApplyLinq.
               If Not _currentCache.Success Then
                  Return _currentCache
               End If

            End If

            ' The max-rows handler runs for a capped result whether it came from the cache or was
            ' just loaded.
            If _currentCache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(_currentCache)

            ' The caller gets a filtered copy for this WebUID, while the cached entry keeps every
            ' row for other users.
            Return _currentCache.ApplyLinq(WebUID)

         Finally

            'Hide hour glass
            RENNONOR.HideDALHourGlass?.Invoke()

         End Try

      End Function

      '@CodeFirstGeneratedCode
      Public Function Save(ByVal TaxReturnID As Integer?, ByVal StateFilingYNAnswerID As Integer?, ByVal WebUID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As ProcResult

         Dim _SQLParameters As New List(Of SqlParameter)
         Dim _userName As String = Nothing
         ' A supplied TaxReturnID marks the save as an update. It drives the ChangeLogHelper mode
         ' and the change-log action value, which is 2 for an update and 1 otherwise.
         Dim _isUpdate As Boolean = TaxReturnID.HasValue
         Dim _hasChangeLog As Boolean = RENNONOR.HasChangeLog

         RENNONOR.LastActivityDateTime = DateTime.Now

         Try

            ' TaxReturnID is InputOutput so that the procedure can hand back the saved ID, which
            ' is read after ExecuteNonQuery.
            _SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            _SQLParameters.Add(ParameterHelper.CreateParameter("StateFilingYNAnswerID", SqlDbType.Int, ParameterDirection.Input, StateFilingYNAnswerID))
            _SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim _result As New ProcResult With {.ProcName = "usp_SaveTaxReturn_StateFiling", .RootName = "TaxReturn_StateFiling", .Parameters = _SQLParameters, .ProcType = Enums.ProcType.SAVE}

            'Check row security exists
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
               ' Same rule as in Get: with row security on, a save without a WebUID stops here
               ' with nothing executed.
               _result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
               Return _result
            End If

            If WebUID.HasValue Then

               'Check user credential exists
               Dim _webuser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If Not _webuser.Success Then
                  _result.Finalise(_userName, Nothing, _webuser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return _result
               Else
                  _userName = _webuser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                  ' The user's own HASCHANGELOG flag replaces the global default taken above.
                  _hasChangeLog = _webuser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
               End If

               'Check user role details exists
               _webuser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, _webuser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
               If Not _webuser.Success Then
                  _result.Finalise(_userName, Nothing, _webuser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return _result
               ElseIf GeneralHelpers.IsEmpty(_webuser.Data) Then
                  _result.Finalise(_userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                  Return _result
               End If

               'Check user row security exists
               _webuser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
               If Not _webuser.Success Then
                  _result.Finalise(_userName, Nothing, _webuser.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return _result
               ElseIf GeneralHelpers.IsEmpty(_webuser.Data) Then
                  _result.Finalise(_userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                  Return _result
               End If

            End If

            'Show hour glass
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim _cl As New ChangeLogHelper(_isUpdate, False, False)
            Dim _original As CacheItem = Nothing
            Dim _tableTaskID As Integer? = Nothing
            Dim _tableName As String = Nothing
            Dim _TaxReturnID_original As Integer? = Nothing
            Dim _StateFilingYNAnswerID_original As Integer? = Nothing

            ' For an update, the stored values are read through Get, which may be served from
            ' cache and is filtered for this WebUID. For an insert, the originals stay Nothing, so
            ' each supplied value is compared against Nothing.
            If _hasChangeLog Then

               'Read previous record from database to check value changes
               If _isUpdate Then
                  _original = RENNONOR.DataLayer.TaxReturn_StateFiling.Get(TaxReturnID, WebUID)
                  If Not _original.Success Then
                     _result.Finalise(Nothing, Nothing, _original.ExtendedErrorMessage, Nothing, Nothing, False)
                     Return _result
                  End If
                  If GeneralHelpers.IsNotEmpty(_original.Data) Then
                     _TaxReturnID_original = _original.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                     _StateFilingYNAnswerID_original = _original.Data.Rows(0).Field(Of Integer?)(Fields.STATEFILINGYNANSWERID)
                  End If
               End If

               'Apply changelog value compare statements
               _cl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, _TaxReturnID_original, Nothing, Nothing, False)
               ' Both the new and the old answer IDs are turned into display names through
               ' YNAnswer. SafeRows(0)? yields Nothing when no row is found.
               _cl.Compare(Of Integer?)("State Filing?", StateFilingYNAnswerID, _StateFilingYNAnswerID_original, If(StateFilingYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, StateFilingYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(_StateFilingYNAnswerID_original.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, _StateFilingYNAnswerID_original, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            End If

            Dim _conn As Connection
            Dim _cmd As SqlCommand
            Dim _start As Long

            _conn = New Connection
            _start = DateTime.Now.Ticks

            Try

               If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  Throw New Exception(_conn.ConnectionError)
               End If

               _cmd = New SqlCommand() With {.Connection = _conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_StateFiling), .CommandText = _result.ProcName}
               _cmd.Parameters.AddRange(_SQLParameters.ToArray)

               ' A DBNull output ID raises an exception, so the save is finalised as a failure
               ' even though the procedure ran.
               _cmd.ExecuteNonQuery()

               'Get ouput parameters
               If _cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
               _result.ReturnValue = DirectCast(_cmd.Parameters("@TaxReturnID").Value, Integer?)

               ' Only non-web callers record a cache expiry for the save procedure.
               If Not RENNONOR.IsWeb Then
                  RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_StateFiling)
               End If

               _result.Finalise(_userName, _start, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
               _result.Finalise(_userName, _start, Nothing, Nothing, ex, False)
            Catch ex As Exception
               _result.Finalise(_userName, _start, Nothing, ex, Nothing, False)
            Finally

               'Expire cache
               CacheExpiry.ExpireSaveRelatedCache()

               'Save change
               If _hasChangeLog AndAlso _result.Success AndAlso _cl.HasChanges Then
                  ' The saved row is read back by the returned ID, which also works for an insert,
                  ' so the change-log entry can carry the row's TAXRETURNFULLNAME.
                  Dim _latest As CacheItem = RENNONOR.DataLayer.TaxReturn_StateFiling.Get(_result.ReturnValue, WebUID)
                  RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(_isUpdate, 2, 1), _cl.ChangeText, _result.ReturnValue, _latest.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), _tableTaskID, _tableName, Enums.DBChangeLogKey.TaxReturn_StateFiling, WebUID, Nothing, Nothing)
               End If

               If _conn IsNot Nothing Then _conn.CloseConn()
               _conn.Dispose()

            End Try

            ' Errors from the save have already been recorded in the result by Finalise, so the
            ' caller checks Success rather than catching exceptions.
            Return _result

         Finally

            'Hide hour glass
            RENNONOR.HideDALHourGlass?.Invoke()

         End Try

      End Function

   End Class

End Namespace
