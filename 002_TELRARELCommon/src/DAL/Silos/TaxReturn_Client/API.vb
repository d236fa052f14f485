' Reads and saves the client record of a tax return through two stored procedures, with an
' in-memory cache in front of the read. Get first applies the row security gate and resolves the
' caller's composite user name. It then purges expired cache entries and returns the newest
' matching entry, or queries the database and caches the result trimmed to the configured maximum
' rows. Save runs role and row security checks for the caller and, when change logging is on,
' reads the current record to build a change log before executing the save procedure. After the
' save it expires related caches and, on success, writes a change log entry; database and
' connection errors are reported through Finalise on the returned object rather than rethrown.
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace DAL.Silos.TaxReturn_Client

''' <summary>
''' Cache list and credentials are instance members, so each instance created through the
''' constructor keeps its own independent cache.
''' </summary>
Public Class API
   ''' <summary>
   ''' Set only in the constructor and used for every OpenConn call in both Get and Save.
   ''' </summary>
   Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache"

   ''' <summary>
   ''' BlockingCollection is backed by a ConcurrentQueue by default, which the expiry purge in Get
   ''' relies on to visit each entry exactly once.
   ''' </summary>
   Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

   ''' <summary>
   ''' Default property, so api(id) works. It is True only when exactly one entry has that
   ''' CacheItemID; zero or several matches both give False.
   ''' </summary>
   Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
   End Property

   Friend Property CacheName As String = "TaxReturn_Client"

   Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub

#End Region

#Region "Get - READ ONLY"

   ' return from cache if there, else, get it then return it
   Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      ' Starts as the result for this call and is replaced by a cached entry if one matches. The
      ' check after the cache search treats a Nothing MasterData as a cache miss.
      Dim CacheItem As New CacheItem(TaxReturnID) With {
         .ProcName = "usp_GetTaxReturn_Client",
         .RootName = "TaxReturn_Client",
         .RootDisplayName = "TaxReturn_Client"
      }

      ' Stays Nothing when no WebUID is given, so Finalise records no user name.
      Dim CompositeUsername As String = Nothing

      ' Stamped before any check, so even calls rejected by row security count as activity.
      RENNONOR.LastActivityDateTime = DateTime.Now
      ' The Finally hides the hourglass on every exit, including the early returns that happen
      ' before ShowDALHourGlass is invoked.
      Try

         ' row security check
         If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
            ' Only this row security rejection passes True as the last Finalise argument. It
            ' returns without touching the cache or the database.
            CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return CacheItem
         End If

         ' Populate composite user name (if required) - this will be written out to the database to identify the current user name
         ' NOTE - no row security is applied here, as the record MUST exist, otherwise we would not be able to login/impersonate it.
         If WebUID.HasValue Then
            ' A failed user lookup copies its ExtendedErrorMessage into the result and ends the
            ' call before the cache is read.
            Dim ProcResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not ProcResult.Success Then
               CacheItem.Finalise(CompositeUsername, Nothing, ProcResult.ExtendedErrorMessage, Nothing, Nothing, False)
               Return CacheItem
            End If
            ' Reads Rows(0) directly, so a successful user lookup is expected to return at least
            ' one row.
            CompositeUsername = ProcResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
         End If

         ' If there are any cached items older than the expiry time, get rid of them
         For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
         Next

         ' find most recent cached item that fits the critera - works with/without linq
         ' There could be multiple records matching the critera (e.g. a lookup for maxrow datasets)
         For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
            If item.IsMaxRows Then
               If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                  CacheItem = item
                  Exit For
               End If
            Else
               If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                  CacheItem = item
                  Exit For
               End If
            End If
         Next

         ' if no match, go back to the database to get the data
         If CacheItem.MasterData Is Nothing Then

            ' set params
            CacheItem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, expiry minutes and row limit all come from the data layer's per-procedure
            ' settings for usp_GetTaxReturn_Client.
            CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Client)
            CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Client)
            CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Client)

            ' set parameters
            Dim Connection As New Connection
            Dim sqlCmd As SqlCommand
            Dim da As New SqlDataAdapter
            Dim dt As New DataTable
            ' Tick count passed to Finalise on every outcome of the query, success or failure.
            Dim StartTime As Long = DateTime.Now.Ticks
            ' Parameters records the same SQLParameters that are added to the command below.
            CacheItem.Parameters = CacheItem.SQLParameters

            Try
               ' The hourglass is shown only when the database is actually queried; cache hits
               ' skip it.
               RENNONOR.ShowDALHourGlass?.Invoke()
               ' Open the DB connection
               If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
               sqlCmd = New SqlCommand() With {
                  .Connection = Connection.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = CacheItem.QueryTimeout,
                  .CommandText = CacheItem.ProcName
               }
               ' pass in parameters
               sqlCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
               ' execute the sql
               da.SelectCommand = sqlCmd
               ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
               ' constraints while Fill loads the rows.
               dt.BeginLoadData()
               da.Fill(dt)
               dt.EndLoadData()

               ' load into cache
               Dim rowCount As Integer = dt.Rows.Count()
               ' Example: with MaxRows 500, 501 returned rows set IsMaxRows and keep only the
               ' first 500. Exactly 500 rows are not flagged.
               If rowCount > CacheItem.MaxRows Then
                  CacheItem.IsMaxRows = True
                  dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable()
               End If
               CacheItem.MasterData = dt
               ' Added to the shared list before Finalise, so later calls can find it in the cache
               ' search. A failed Fill skips this line, so failures are never cached.
               CacheItemList.Add(CacheItem)
               CacheItem.Finalise(CompositeUsername, StartTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
               ' The SqlException catch must come before the generic one, because SqlException
               ' derives from Exception. SQL errors go to the fifth Finalise argument, other
               ' errors to the fourth.
               CacheItem.Finalise(CompositeUsername, StartTime, Nothing, Nothing, ex, False)

            Catch ex As Exception
               CacheItem.Finalise(CompositeUsername, StartTime, Nothing, ex, Nothing, False)

            Finally
               ' Runs whether the query succeeded or failed, closing the connection and releasing
               ' the adapter.
               Connection?.CloseConn()
               Connection.Dispose()
               da.Dispose()
            End Try

            ' A failed query returns here, skipping the max-rows callback and ApplyLinq.
            If Not CacheItem.Success Then Return CacheItem
         End If

         ' Linq security is applied here (it removes rows from the database/cache result set based on who the current user is)
         If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
         Return CacheItem.ApplyLinq(WebUID)

      Finally
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function

#End Region

#Region "Save"

   ''' <summary>
   ''' Inserts when TaxReturnID is Nothing and updates otherwise. ClientID is not sent to the
   ''' procedure; it is used only for the row security check. The new or existing id comes back in
   ''' ReturnValue.
   ''' </summary>
   Public Function Save(TaxReturnID As Integer?,
                        FirstName As String,
                        MiddleName As String,
                        LastName As String,
                        SexID As Integer?,
                        BirthDate As Date?,
                        CompositeSocialSecurityNo As String,
                        Occupation As String,
                        PhoneCodeCountryID As Integer?,
                        PhoneNo As String,
                        Optional WebUID As Integer? = Nothing,
                        Optional ClientID As Integer? = Nothing) As ProcResult
      Dim args As New List(Of SqlParameter)
      Dim CompositeUserName As String = Nothing
      Dim IsUpdate As Boolean = TaxReturnID.HasValue
      ' The global setting applies when there is no WebUID. Otherwise it is replaced by the user's
      ' own HASCHANGELOG flag below.
      Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
         ' set parameters (note, output parameter is last in list, which is referred to below)
         args.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
         args.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
         args.Add(ParameterHelper.CreateParameter("MiddleName", SqlDbType.VarChar, ParameterDirection.Input, MiddleName))
         args.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
         args.Add(ParameterHelper.CreateParameter("SexID", SqlDbType.Int, ParameterDirection.Input, SexID))
         args.Add(ParameterHelper.CreateParameter("BirthDate", SqlDbType.Date, ParameterDirection.Input, BirthDate))
         args.Add(ParameterHelper.CreateParameter("CompositeSocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, CompositeSocialSecurityNo))
         args.Add(ParameterHelper.CreateParameter("Occupation", SqlDbType.VarChar, ParameterDirection.Input, Occupation))
         args.Add(ParameterHelper.CreateParameter("PhoneCodeCountryID", SqlDbType.Int, ParameterDirection.Input, PhoneCodeCountryID))
         args.Add(ParameterHelper.CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, PhoneNo))
         args.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
         ' ProcResult carries the same args list that is later added to the command, tagged as a
         ' SAVE.
         Dim ProcResult = New ProcResult() With {
            .ProcName = "usp_SaveTaxReturn_Client",
            .RootName = "TaxReturn_Client",
            .Parameters = args,
            .ProcType = Constants.Enums.ProcType.SAVE
         }

         ' row security check
         If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
            ' Rejected before any database call, using the same row security rule as Get.
            ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return ProcResult
         End If

         ' security check / populate CompositeUserName
         If WebUID.HasValue Then
            ' Each of the three lookups below copies its ExtendedErrorMessage into the result on
            ' failure and returns before anything is saved.
            Dim CacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not CacheItem.Success Then
               ProcResult.Finalise(CompositeUserName, Nothing, CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
               Return ProcResult
            End If
            CompositeUserName = CacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' The per-user flag overrides the global HasChangeLog read earlier.
            HasChangeLog = CacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
            ' Make sure this current user has role security full access for the current data area / role
            CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, CacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
            If Not CacheItem.Success Then
               ProcResult.Finalise(CompositeUserName, Nothing, CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
               Return ProcResult
            End If
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
               ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
               Return ProcResult
            End If
            ' Make sure this current user has row security permission
            CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
            If Not CacheItem.Success Then
               ProcResult.Finalise(CompositeUserName, Nothing, CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
               Return ProcResult
            End If
            If GeneralHelpers.IsEmpty(CacheItem.Data) Then
               ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
               Return ProcResult
            End If
         End If

         ' ---------------------
         ' START: Data retrieval for changelog
         ' ---------------------
         RENNONOR.ShowDALHourGlass?.Invoke()
         ' Built with IsUpdate. Each Compare call below feeds it, and HasChanges and ChangeText
         ' are read after the save.
         Dim cl As New ChangeLogHelper(IsUpdate, False, False)
         Dim ciTaxReturn_Client As CacheItem = Nothing
         Dim old_TaxReturnID As Integer? = Nothing
         Dim old_FirstName As String = Nothing
         Dim old_MiddleName As String = Nothing
         Dim old_LastName As String = Nothing
         Dim old_SexID As Integer? = Nothing
         Dim old_BirthDate As Date? = Nothing
         Dim old_CompositeSocialSecurityNo As String = Nothing
         Dim old_Occupation As String = Nothing
         Dim old_PhoneCodeCountryID As Integer? = Nothing
         Dim old_PhoneNo As String = Nothing

         ' Old values are fetched only for updates. For an insert they stay Nothing, so each new
         ' value is compared against Nothing.
         If HasChangeLog Then
            If IsUpdate Then
               ' Pre-save DB fetch
               ciTaxReturn_Client = RENNONOR.DataLayer.TaxReturn_Client.Get(TaxReturnID, WebUID)
               If Not ciTaxReturn_Client.Success Then
                  ProcResult.Finalise(Nothing, Nothing, ciTaxReturn_Client.ExtendedErrorMessage, Nothing, Nothing, False)
                  Return ProcResult
               End If
               If GeneralHelpers.IsNotEmpty(ciTaxReturn_Client.Data) Then
                  ' Field(Of Integer?) and similar nullable forms turn a DBNull column into
                  ' Nothing instead of throwing.
                  old_TaxReturnID = ciTaxReturn_Client.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                  old_FirstName = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.FIRSTNAME)
                  old_MiddleName = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.MIDDLENAME)
                  old_LastName = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.LASTNAME)
                  old_SexID = ciTaxReturn_Client.Data.Rows(0).Field(Of Integer?)(Fields.SEXID)
                  old_BirthDate = ciTaxReturn_Client.Data.Rows(0).Field(Of Date?)(Fields.BIRTHDATE)
                  old_CompositeSocialSecurityNo = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.COMPOSITESOCIALSECURITYNO)
                  old_Occupation = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.OCCUPATION)
                  old_PhoneCodeCountryID = ciTaxReturn_Client.Data.Rows(0).Field(Of Integer?)(Fields.PHONECODECOUNTRYID)
                  old_PhoneNo = ciTaxReturn_Client.Data.Rows(0).Field(Of String)(Fields.PHONENO)
               End If
            End If

            cl.Compare("TaxReturnID", TaxReturnID, old_TaxReturnID, Nothing, Nothing, False)
            cl.Compare("First Name", FirstName, old_FirstName, Nothing, Nothing, False)
            cl.Compare("Middle Name", MiddleName, old_MiddleName, Nothing, Nothing, False)
            cl.Compare("Last Name", LastName, old_LastName, Nothing, Nothing, False)
            ' Display names are looked up only for ids that have a value. The ?. operator leaves
            ' the name Nothing when SafeRows yields no row.
            cl.Compare("Sex",
                    SexID, old_SexID,
                    If(Not SexID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Sex.Get(SexID, WebUID).Data, 0)?.Field(Of String)(Sex.Fields.SEXNAME)),
                    If(Not old_SexID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Sex.Get(old_SexID, WebUID).Data, 0)?.Field(Of String)(Sex.Fields.SEXNAME)),
                    False)
            ' Date of Birth is the only comparison that passes True as the last argument.
            cl.Compare("Date of Birth", BirthDate, old_BirthDate, Nothing, Nothing, True)
            cl.Compare("Social Security No", CompositeSocialSecurityNo, old_CompositeSocialSecurityNo, Nothing, Nothing, False)
            cl.Compare("Occupation", Occupation, old_Occupation, Nothing, Nothing, False)
            cl.Compare("Phone Country Code",
                    PhoneCodeCountryID, old_PhoneCodeCountryID,
                    If(Not PhoneCodeCountryID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country_PhoneCode.Get(PhoneCodeCountryID, WebUID).Data, 0)?.Field(Of String)(Country_PhoneCode.Fields.DISPLAYPHONECODE)),
                    If(Not old_PhoneCodeCountryID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country_PhoneCode.Get(old_PhoneCodeCountryID, WebUID).Data, 0)?.Field(Of String)(Country_PhoneCode.Fields.DISPLAYPHONECODE)),
                    False)
            cl.Compare("Phone No", PhoneNo, old_PhoneNo, Nothing, Nothing, False)
         End If

         ' ---------------------
         ' END: Data retrieval for changelog
         ' ---------------------

         ' save the data
         Dim Connection As New Connection
         ' Tick count passed to Finalise on every outcome of the save.
         Dim StartTime As Long = DateTime.Now.Ticks
         Dim sqlCmd As SqlCommand
         Try
            ' Open the DB connection
            If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
            sqlCmd = New SqlCommand() With {
               .Connection = Connection.Conn,
               .CommandType = CommandType.StoredProcedure,
               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Client),
               .CommandText = ProcResult.ProcName
            }
            ' pass in parameters
            sqlCmd.Parameters.AddRange(args.ToArray)
            ' Execute the proc
            sqlCmd.ExecuteNonQuery()
            ' Check the proc returned an output value
            If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
            ' Set the ReturnValue (this is the proposed new TaxReturnID, if the save succeeded, it will become teh TaxReturnID for this record)
            ProcResult.ReturnValue = DirectCast(sqlCmd.Parameters("@TaxReturnID").Value, Integer?)
            ' Track / update all cache expiries
            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Client)
            ' Finalse the process as successful
            ProcResult.Finalise(CompositeUserName, StartTime, Nothing, Nothing, Nothing, False)

         Catch ex As SqlException
            ' As in Get, SQL errors go to the fifth Finalise argument and other exceptions to the
            ' fourth.
            ProcResult.Finalise(CompositeUserName, StartTime, Nothing, Nothing, ex, False)

         Catch ex As Exception
            ProcResult.Finalise(CompositeUserName, StartTime, Nothing, ex, Nothing, False)

         Finally
            ' expire / drop cache
            CacheExpiry.ExpireSaveRelatedCache()
            ' A change log entry is written only when logging is on, the save succeeded and at
            ' least one Compare recorded a difference.
            If HasChangeLog AndAlso
           ProcResult.Success AndAlso
           cl.HasChanges Then

               ' ---------------------
               ' START: Save changelog entry
               ' ---------------------
               ' Get the new record as a datatable
               Dim ciWebPage As CacheItem = RENNONOR.DataLayer.TaxReturn_Client.Get(ProcResult.ReturnValue, WebUID)
               ' Passes 2 when IsUpdate and 1 otherwise. Its result is not checked, so a change
               ' log failure does not alter ProcResult.
               RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                  If(IsUpdate, 2, 1),
                                                  cl.ChangeText,
                                                  ProcResult.ReturnValue,
                                                  GeneralHelpers.SafeRows(ciWebPage.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                                  Nothing, Nothing, Constants.Enums.DBChangeLogKey.TaxReturn_Client, WebUID, Nothing, Nothing)
               ' ---------------------
               ' END: Save changelog entry
               ' ---------------------
            End If
            ' The connection is closed only after the change log step, whether or not the save
            ' succeeded.
            Connection?.CloseConn()
            Connection.Dispose()
         End Try

         ' Returned on both success and failure; callers must check Success.
         Return ProcResult

      Finally
         ' Hides the hourglass on every exit, including the security rejections that return before
         ' ShowDALHourGlass is invoked.
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try
   End Function

#End Region

End Class

End Namespace
