' Reads and saves the dependent answers of a tax return by calling stored procedures. Reads are
' cached per API instance in a thread-safe collection. Each Get first drops expired entries, then
' reuses the entry with the latest expiry whose TaxReturnID matches, and queries the database only
' when no entry matches. Save runs the user, role and row security checks when a WebUID is given,
' and it captures the stored values before the write so a change log can be built. After every
' write attempt, Save expires the related caches.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Dependent
''' <summary>
''' Handles the Get and Save method for TaxReturn_Dependent
''' A cachelist is managed to store the recent queries executed
''' </summary>
Public Class API

#Region "Declarations"

  ''' <summary>
  ''' Supplies the server, database and login that each Get and Save passes to OpenConn for its own
  ''' connection.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by every Get call on this instance; the BlockingCollection lets concurrent callers take
  ''' and add items without extra locking.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_Dependent"

#End Region

#Region "New"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "CacheExists"

  ''' <summary>
  ''' True only when exactly one cached item has this ID, so a duplicate ID or a missing ID both
  ''' give False. IDs come from Date.Now.Ticks when an item is first filled.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item)
                                   Return item.CacheItemID = id
                                 End Function).Count = 1
    End Get
  End Property

#End Region

#Region "Get"

  ''' <summary>
  ''' Returns either a reused cached result or a freshly queried one, passed through ApplyLinq for
  ''' the given WebUID; failures are reported in the returned item's Finalise state rather than
  ''' thrown.
  ''' </summary>
  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

    Dim CacheItem As CacheItem = New CacheItem(TaxReturnID)

    CacheItem.ProcName = "usp_GetTaxReturn_Dependent"
    CacheItem.RootName = "TaxReturn_Dependent"
    CacheItem.RootDisplayName = "TDO"

    Dim currentWebUser As String = Nothing

    ' Every call counts as activity, including calls that return early or only hit the cache.
    RENNONOR.LastActivityDateTime = Date.Now

    Try

      'early return if row security is enabled and no webuid is passed
#Disable Warning BC42016
      ' With row security on, a caller with no WebUID gets no data at all; the item is returned
      ' flagged as a row security error.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
#Enable Warning BC42016
        CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing,
          RowSecurityError:=True)
        Return CacheItem
      End If

      If WebUID.HasValue Then

        ' Resolves the WebUID to a composite user name, which is passed to every later Finalise
        ' call for this request.
        Dim res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

        If Not res.Success Then
          CacheItem.Finalise(currentWebUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing)
          Return CacheItem
        Else
          ' A successful lookup is assumed to return at least one row; only the first row is read.
          currentWebUser = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

      End If

      ' The loop bound is fixed at the starting count, so each original item is taken once from
      ' the front (the default backing store is a FIFO queue) and re-added at the back only if it
      ' has not expired. As a result, expired entries are dropped and live entries keep their
      ' relative order.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'find out if there is actually any need to re-execute the query
      For Each item In CacheItemList.OrderByDescending(Function(ci)
                                                         Return ci.ExpiryDateTime
                                                       End Function)

        If item.IsMaxRows Then

          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            CacheItem = item
            Exit For
          End If

        Else

          'A cached query that does not return max rows is only eligible for use
          'if the exact same parameters were used
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            CacheItem = item
            Exit For
          End If

        End If


      Next

      ' Only an item taken from the cache already carries MasterData, so reaching this block means
      ' nothing matched and the procedure must run.
      If CacheItem.MasterData Is Nothing Then

        ' The ID comes from the current tick count, which is what CacheExists later searches for.
        CacheItem.CacheItemID = Date.Now.Ticks

        'tables
        CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_Dependent)
        ' Timeout, expiry and row limit are looked up per procedure each time, so changes to them
        ' apply to the next cache miss.
        CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_Dependent)
        CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_Dependent)

        Dim con As New Connection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim proccallduration = DateTime.Now.Ticks

        CacheItem.Parameters = CacheItem.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(con.ConnectionError)
          End If

          cmd = New SqlCommand With {
            .Connection = con.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
            }

          cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          Dim rowCount As Integer = dt.Rows.Count

          ' For example, with MaxRows 500 and 620 rows returned, only the first 500 rows are kept
          ' and IsMaxRows is set; the full result is never held.
          If rowCount > CacheItem.MaxRows Then

            CacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable

          End If

          CacheItem.MasterData = dt

          ' The item is cached only after a successful fill; if the connection, command or Fill
          ' throws, control jumps to a Catch and the item is never added.
          CacheItemList.Add(CacheItem)

          CacheItem.Finalise(currentWebUser, proccallduration, Nothing, Nothing, Nothing)

        Catch sex As SqlException

          CacheItem.Finalise(currentWebUser, proccallduration, Nothing, Nothing, sex)

        Catch ex As Exception

          CacheItem.Finalise(currentWebUser, proccallduration, Nothing, ex, Nothing)

        Finally

          If con IsNot Nothing Then
            con.CloseConn()
          End If

          con.Dispose()
          da.Dispose()

        End Try

        ' A failed query returns its error state directly, so ApplyLinq and the max-rows handler
        ' are not invoked on it.
        If Not CacheItem.Success Then
          Return CacheItem
        End If

      End If

      ' Runs for both a fresh result and a cached one that was truncated, so the handler can fire
      ' on every reuse.
      If CacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
      End If

      Return CacheItem.ApplyLinq(WebUID)

    Finally

      ' Hides the hourglass on every exit path, including early returns where it was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

#End Region

#Region "Save"

  ''' <summary>
  ''' A null TaxReturnID makes this an insert; the ID is sent as InputOutput so the procedure can
  ''' return the new or existing key.
  ''' </summary>
  Public Function Save(TaxReturnID As Integer?,
                                   DependentYNAnswerID As Integer?,
                                   HOHContributionYNAnswerID As Integer?,
                                   SpouseDependentYNAnswerID As Integer?,
                                   WebUID As Integer?,
                                   Optional ClientID As Integer? = Nothing) As ProcResult

    'start declarations
    Dim Parameters As New List(Of SqlParameter)
    Dim currentWebUser As String = Nothing
    Dim IsEdit As Boolean = TaxReturnID.HasValue
    ' Starts from the global setting but is replaced by the per-user flag once a WebUID is
    ' validated.
    Dim HasChangeLog = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      'start parameters

      Parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      Parameters.Add(ParameterHelper.CreateParameter("DependentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, DependentYNAnswerID))
      Parameters.Add(ParameterHelper.CreateParameter("HOHContributionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HOHContributionYNAnswerID))
      Parameters.Add(ParameterHelper.CreateParameter("SpouseDependentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseDependentYNAnswerID))
      Parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim proc As New ProcResult With {
        .ProcName = "usp_SaveTaxReturn_Dependent",
        .RootName = "TaxReturn_Dependent",
        .Parameters = Parameters,
        .ProcType = Enums.ProcType.SAVE
      }

      'early return if row security is enabled and no webuid is passed
#Disable Warning BC42016
      ' Same rule as Get: with row security on, saving without a WebUID is refused before any
      ' database work.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
#Enable Warning BC42016
        proc.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing,
          RowSecurityError:=True)
        Return proc
      End If

      If WebUID.HasValue Then

#Region "SECURITY"

#Region "Is User Allowed to Save?"

        ' The user must resolve successfully; the role ID from this row then drives the role check
        ' below.
        Dim res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

        If Not res.Success Then
          proc.Finalise(currentWebUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing)
          Return proc
        Else
          currentWebUser = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          HasChangeLog = res.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
        End If

#End Region

#Region "Role Security"

        'check if this user has access based on their role
        'if the current user was not validated as an admin
        res = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

        ' A failed lookup and an empty result are reported separately, so a caller can tell a
        ' query error from a denied permission.
        If Not res.Success Then
          proc.Finalise(currentWebUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing)
          Return proc
        End If

        If GeneralHelpers.IsEmpty(res.Data) Then
          proc.Finalise(currentWebUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing)
          Return proc
        End If

#End Region

#Region "Row Security"

        ' Row security is checked against the supplied ClientID; an empty result means this user
        ' cannot edit that client's rows.
        res = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

        If Not res.Success Then
          proc.Finalise(currentWebUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing)
          Return proc
        End If

        If GeneralHelpers.IsEmpty(res.Data) Then
          proc.Finalise(currentWebUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing)
          Return proc
        End If

#End Region

#End Region

      End If

#Region "CHANGE LOG - INITIALISATION PHASE"

      ' Shown before the change-log lookups, which may themselves query the database.
      RENNONOR.ShowDALHourGlass?.Invoke()

      'create changeloghelper
      Dim clh As New ChangeLogHelper(IsEdit, False, False)
      'declare changelog helper related data sets that are filled later only if an edit
      Dim dsDB As CacheItem = Nothing
      Dim ldbClientID As Integer?
      Dim ldbClientName As String = Nothing
      Dim lDBTaxReturnID As Integer?
      Dim lDBDependentYNAnswerID As Integer?
      Dim lDBHOHContributionYNAnswerID As Integer?
      Dim lDBSpouseDependentYNAnswerID As Integer?

      ' The stored values must be read before the save, because after ExecuteNonQuery the database
      ' holds only the new values.
      If HasChangeLog Then

        'get comparison record before executing
        If IsEdit Then

          'we won't need to use a row security ID because the webuid has already been validated for row security
          dsDB = RENNONOR.DataLayer.TaxReturn_Dependent.Get(TaxReturnID, WebUID)

          ' A failed read of the current record aborts the save before any write happens.
          If Not dsDB.Success Then
            proc.Finalise(Nothing, Nothing, dsDB.ExtendedErrorMessage, Nothing, Nothing)
            Return proc
          End If

          'mandatory
          If GeneralHelpers.IsNotEmpty(dsDB.Data) Then
            ' If the record is not found, these stay Nothing, so every field compares as newly
            ' set.
            lDBTaxReturnID = dsDB.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            lDBDependentYNAnswerID = dsDB.Data.Rows(0).Field(Of Integer?)(Fields.DEPENDENTYNANSWERID)
            lDBHOHContributionYNAnswerID = dsDB.Data.Rows(0).Field(Of Integer?)(Fields.HOHCONTRIBUTIONYNANSWERID)
            lDBSpouseDependentYNAnswerID = dsDB.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEDEPENDENTYNANSWERID)
          End If

        End If


        'compare properties 
        clh.Compare("TaxReturnID", TaxReturnID, lDBTaxReturnID, Nothing, Nothing, False)
        ' Each field is compared by ID and also by its display name. Up to two YNAnswer lookups
        ' run per field, one for the new ID and one for the stored ID. The ?. operator gives a
        ' Nothing name when no row comes back.
        clh.Compare("Dependents?", DependentYNAnswerID, lDBDependentYNAnswerID,
                    If(DependentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, DependentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    If(lDBDependentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, lDBDependentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    False)
        clh.Compare("HOH Contributed 50% Costs?", HOHContributionYNAnswerID, lDBHOHContributionYNAnswerID,
                    If(HOHContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HOHContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    If(lDBHOHContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, lDBHOHContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    False)
        clh.Compare("Spouse Dependents Claimed?", SpouseDependentYNAnswerID, lDBSpouseDependentYNAnswerID,
                    If(SpouseDependentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseDependentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    If(lDBSpouseDependentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, lDBSpouseDependentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                    False)

      End If

#End Region


      'start connection
      Dim con As New Connection
      Dim cmd As SqlCommand
      ' The start tick is passed to Finalise so the call duration can be recorded whether the save
      ' succeeds or fails.
      Dim proccallduration As Long = Date.Now.Ticks

      Try

#Disable Warning BC42016
        If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
#Enable Warning BC42016
          Throw New Exception(con.ConnectionError)
        End If


        cmd = New SqlCommand With {
          .Connection = con.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_Dependent),
          .CommandText = proc.ProcName
        }

        cmd.Parameters.AddRange(Parameters.ToArray)

        'execute
        cmd.ExecuteNonQuery()

        ' A DBNull output is treated as a failure; throwing here routes it to the generic Catch,
        ' so proc carries the error.
        If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxReturnID")
        Else
          proc.ReturnValue = cmd.Parameters("@TaxReturnID").Value
        End If

        ' Outside the web context, the write is also recorded against this procedure in
        ' DBWebCacheExpiry.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_Dependent)
        End If

        proc.Finalise(currentWebUser, proccallduration, Nothing, Nothing, Nothing)

      Catch sex As SqlException

        proc.Finalise(currentWebUser, proccallduration, Nothing, Nothing, sex)

      Catch ex As Exception

        proc.Finalise(currentWebUser, proccallduration, Nothing, ex, Nothing)

      Finally

        'Expire the standard get/query types for this silo, only called if an update was executed, an insert was executed or a stored procedure was run.
        CacheExpiry.ExpireSaveRelatedCache()

#Region "CHANGE LOG - LOG PHASE"

        ' A change log is written only for a successful save that changed something. The saved
        ' record is re-read by its returned ID to obtain the display name.
        If HasChangeLog AndAlso proc.Success AndAlso clh.HasChanges Then

          Dim dsDefault = RENNONOR.DataLayer.TaxReturn_Dependent.Get(proc.ReturnValue, WebUID)

          RENNONOR.DataLayer.ChangeLog.Save(
              Nothing,
              If(IsEdit, Constants.Enums.Action.EDIT, Constants.Enums.Action.ADD),
              clh.ChangeText,
              proc.ReturnValue,
              GeneralHelpers.SafeRows(dsDefault.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
              ldbClientID,
              ldbClientName,
              Enums.WinScreen.TAXRETURN_DEPENDENT,
              WebUID,
              Nothing,
              Nothing
            )

        End If

#End Region

        If con IsNot Nothing Then
          con.CloseConn()
        End If

        con.Dispose()

      End Try

      ' Errors are never thrown to the caller; success or failure is carried in the returned
      ' ProcResult.
      Return proc

    Finally

      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

#End Region

End Class
End Namespace
