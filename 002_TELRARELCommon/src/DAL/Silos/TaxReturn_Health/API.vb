' Reads and saves TaxReturn_Health data through stored procedures, keeping read results in an
' in-memory cache. Get checks row security and the user, drops expired cache entries, and reuses
' an entry whose TaxReturnID matches. Otherwise it queries the database, caps the rows and caches
' the result, and it always returns a user-filtered copy through ApplyLinq. Save runs the same
' user checks plus role and row permission checks. It then compares the new values with the stored
' ones to build a change log, executes the save procedure, reads back the ID, expires related
' caches, and writes the log only if the save succeeded.
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Health
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Helpers
Imports System.Data.Common
Namespace DAL.Silos.TaxReturn_Health

#Region "API"

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials


#Region "Properties"

  ''' <summary>
  ''' Shared by every call on this instance. Get removes expired items and adds new results here.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_Health"


  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item has the ID, so no match and duplicate matches both give
      ' False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region "Constructors"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Methods"

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

    Dim Result As New CacheItem(TaxReturnID)
    Result.ProcName = "usp_GetTaxReturn_Health"
    Result.RootName = "TaxReturn_Health"
    Result.RootDisplayName = "TDO"

    Dim CompositeUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try


      'Row Security - if row security exists then there must be a WebUID specified
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' With row security on, a read without a WebUID ends here without touching the cache or
        ' database.
        Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return Result
      End If

      'If WebUID is specified, check that it exists
      If WebUID.HasValue Then
        Dim DALUserResult As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If DALUserResult.Success = False Then
          Result.Finalise(CompositeUserName, Nothing, DALUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return Result
        Else
          ' The composite user name from the first row is passed to every later Finalise call.
          CompositeUserName = DALUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      'Expire all old cache
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        ' The count is taken once before the loop, so each item is taken once. It is put back only
        ' if it has not yet expired, which drops stale entries.
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'Apply any parameters and refresh if necessary
      For Each CheckResult In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

        ' Items are checked newest expiry first, and the first one with an exactly matching
        ' TaxReturnID is used, whether or not it was capped.
        If CheckResult.IsMaxRows Then

          'Check if the parameters match
          If GeneralHelpers.ExactMatch(CheckResult.TaxReturnID, TaxReturnID) Then
            Result = CheckResult
            Exit For
          End If

        Else

          'Check if the parameters match
          If GeneralHelpers.ExactMatch(CheckResult.TaxReturnID, TaxReturnID) Then
            Result = CheckResult
            Exit For
          End If

        End If
      Next

      ' MasterData is still Nothing only when no cached item matched, so only then is the database
      ' queried.
      If Result.MasterData Is Nothing Then

        ' The current tick count serves as the new item's ID, which CacheExists later looks up.
        Result.CacheItemID = Date.Now.Ticks
        Result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_Health)
        Result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_Health)
        Result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_Health)

        'Get Result
        Dim DBConnection As New Connection
        Dim Command As SqlCommand
        Dim Adapter As New SqlDataAdapter
        Dim DT As New DataTable
        Dim Start As Long = Date.Now.Ticks

        Result.Parameters = Result.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(DBConnection.ConnectionError)
          End If

          Command = New SqlCommand With {
          .Connection = DBConnection.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = Result.QueryTimeout,
          .CommandText = Result.ProcName
          }

          Command.Parameters.AddRange(Result.SQLParameters.ToArray())

          Adapter.SelectCommand = Command

          DT.BeginLoadData()
          Adapter.Fill(DT)
          DT.EndLoadData()


          Dim DTRowCount As Integer = DT.Rows.Count
          ' For example, with MaxRows 500 and 620 rows returned, only the first 500 are kept and
          ' IsMaxRows is set. The cache then holds the capped table.
          Dim HandleMaxRows As Boolean? = DTRowCount > Result.MaxRows

          If HandleMaxRows Then
            Result.IsMaxRows = True
            DT = DT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
          End If

          Result.MasterData = DT

          ' The item is cached only after a successful fill; exceptions skip this and go to
          ' Finalise with the error.
          CacheItemList.Add(Result)

          Result.Finalise(CompositeUserName, Start, Nothing, Nothing, Nothing, False)

        Catch s As SqlException
          Result.Finalise(CompositeUserName, Start, Nothing, Nothing, s, False)
        Catch ex As Exception
          Result.Finalise(CompositeUserName, Start, Nothing, ex, Nothing, False)
        Finally
          ' Runs on success and failure, so the connection and adapter are released either way.
          DBConnection?.CloseConn()
          DBConnection.Dispose()
          Adapter.Dispose()
        End Try

        ' A failed query returns here, so ApplyLinq never runs on an empty result.
        If Result.Success = False Then
          Return Result
        End If

      End If

      'The master cache is stored complete and expired on all saves
      'Handle max rows by replacing results with the first X rows
      If Result.IsMaxRows Then
        ' Fresh and cached capped results both raise this callback before the filtered copy is
        ' returned.
        RENNONOR.HandleDALIsMaxRows?.Invoke(Result)
      End If

      'Apply links and linq at the very end, when we are ready to return, so it is clone of cached object, and is not actually cached
      Return Result.ApplyLinq(WebUID)

    Finally
      ' Runs on every exit, including the early returns before the hourglass was shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#Region "Save Methods"

  ''' <summary>
  ''' Creates a record when TaxReturnID is Nothing and updates one otherwise. It returns a
  ''' ProcResult whose ReturnValue holds the saved ID.
  ''' </summary>
  Public Function [Save](
                        TaxReturnID As Integer?,
                        HealthYNAnswerID As Integer?,
                        WebUID As Integer?,
                        Optional ClientID As Integer? = Nothing
                        ) As ProcResult


    'Setup the parameters
    Dim SQLParameters As New List(Of SqlParameter)

    Dim CompositeUserName As String = Nothing

    ' Decides both the change log action and whether the current values are read for comparison.
    Dim IsInsert As Boolean = Not TaxReturnID.HasValue

    ' The global setting applies when no WebUID is given; with a WebUID, the user's own flag
    ' replaces it.
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' InputOutput, so the procedure can return the ID of a new record, which is read back after
      ' the call.
      SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      SQLParameters.Add(ParameterHelper.CreateParameter("HealthYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HealthYNAnswerID))
      SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim Result As New ProcResult With {.ProcName = "usp_SaveTaxReturn_Health", .RootName = "TaxReturn_Health", .Parameters = SQLParameters, .ProcType = Enums.ProcType.SAVE}

      'Handle enhanced security
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) : Return Result

      If WebUID.HasValue Then
        'Check that the user exists
        Dim DALUserResult As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If DALUserResult.Success = False Then Result.Finalise(CompositeUserName, Nothing, DALUserResult.ExtendedErrorMessage, Nothing, Nothing, False) : Return Result
        CompositeUserName = DALUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        'Check that the user has log is set so it is ok to maintain a change log
        HasChangeLog = DALUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        'Check that the user role has at least Add permission on this webscreen
        DALUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DALUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        ' The fixed screen number 561 and the user's role ID are checked for full access. An empty
        ' result means no permission.
        If DALUserResult.Success = False Then Result.Finalise(CompositeUserName, Nothing, DALUserResult.ExtendedErrorMessage, Nothing, Nothing, False) : Return Result
        If GeneralHelpers.IsEmpty(DALUserResult.Data) Then Result.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False) : Return Result

        'Check that the user has row security, if necessary
        DALUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        ' ClientID is checked against the user's row security, and an empty result blocks the
        ' save.
        If DALUserResult.Success = False Then Result.Finalise(CompositeUserName, Nothing, DALUserResult.ExtendedErrorMessage, Nothing, Nothing, False) : Return Result
        If GeneralHelpers.IsEmpty(DALUserResult.Data) Then Result.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False) : Return Result

      End If

      ' Shown only after all permission checks pass; the outer Finally hides it on every path.
      RENNONOR.ShowDALHourGlass?.Invoke()

      'Build the change log
      Dim ChangeLog As New ChangeLogHelper(Not IsInsert, False, False)

      'Handle edit and changelog records, and parent key field values
      Dim TaxReturn_HealthDT As CacheItem = Nothing
      Dim ParentIDForLogging As Integer? = Nothing
      Dim ParentFullStringForLogging As String = Nothing
      Dim TaxReturnIDForLogging As Integer? = Nothing
      Dim HealthYNAnswerIDForLogging As Integer? = Nothing

      ' Logging needs the stored values. On insert they stay Nothing, so every value supplied
      ' counts as a change.
      If HasChangeLog Then

        'Handle edit
        If Not IsInsert Then
          'Get the master DT which we will check against and compare
          TaxReturn_HealthDT = RENNONOR.DataLayer.TaxReturn_Health.Get(TaxReturnID:=TaxReturnID, WebUID:=WebUID)
          'Check for problems
          If Not TaxReturn_HealthDT.Success Then Result.Finalise(Nothing, Nothing, TaxReturn_HealthDT.ExtendedErrorMessage, Nothing, Nothing, False) : Return Result
          'If we have a record, then handle the changelog
          If GeneralHelpers.IsNotEmpty(TaxReturn_HealthDT.Data) Then
            'get the record key field values for logging
            TaxReturnIDForLogging = TaxReturn_HealthDT.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            ' The current stored answer is read through this API's Get, which may come from the
            ' cache and is filtered for the user.
            HealthYNAnswerIDForLogging = TaxReturn_HealthDT.Data.Rows(0).Field(Of Integer?)(Fields.HEALTHYNANSWERID)
          End If
        End If

        'Check the parameter differences by comparing database values with the parameters to save
        ChangeLog.Compare("TaxReturnID", TaxReturnID, TaxReturnIDForLogging, Nothing, Nothing, False)
        ' Both answer IDs are turned into display names through YNAnswer, so the log shows
        ' readable values. A missing ID is logged as Nothing without a lookup.
        ChangeLog.Compare("Affordable Care Act?", HealthYNAnswerID, HealthYNAnswerIDForLogging, If(HealthYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HealthYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(HealthYNAnswerIDForLogging.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HealthYNAnswerIDForLogging, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

      End If

      'Do the save
      Dim DBConnection As New Connection
      Dim Start As Long = Date.Now.Ticks

      Try

        ' A failed open throws into the Catch below, which records the error in the result.
        If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)

        Dim Command As New SqlCommand With {
        .Connection = DBConnection.Conn,
        .CommandType = CommandType.StoredProcedure,
        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_Health),
        .CommandText = Result.ProcName
        }

        Command.Parameters.AddRange(SQLParameters.ToArray)

        Command.ExecuteNonQuery()

        ' A null output ID is treated as a failed save and reported through the general exception
        ' handler.
        If Command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
        Result.ReturnValue = Command.Parameters("@TaxReturnID").Value
        ' Desktop sessions record a cache expiry for this procedure.
        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_Health)

        Result.Finalise(CompositeUserName, Start, Nothing, Nothing, Nothing, False)

      Catch s As SqlException
        Result.Finalise(CompositeUserName, Start, Nothing, Nothing, s, False)
      Catch ex As Exception
        Result.Finalise(CompositeUserName, Start, Nothing, ex, Nothing, False)
      Finally

        'Expire Cache
        CacheExpiry.ExpireSaveRelatedCache()

        'Save the changelog
        If HasChangeLog AndAlso Result.Success AndAlso ChangeLog.HasChanges Then
          ' Action 1 marks an insert and 2 an edit. The record's full name is read back by the
          ' saved ID after cache expiry has run.
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsInsert, 1, 2), ChangeLog.ChangeText, Result.ReturnValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Health.Get(Result.ReturnValue, WebUID).Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ParentIDForLogging, ParentFullStringForLogging, Enums.DBChangeLogKey.TaxReturn_Health, WebUID, Nothing, Nothing)
        End If

        If DBConnection IsNot Nothing Then DBConnection.CloseConn()
        ' The connection is closed and disposed whether the save succeeded or failed.
        DBConnection.Dispose()
      End Try

      ' Failures are returned in the result rather than thrown, so callers must check Success.
      Return Result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#End Region


End Class

#End Region

End Namespace
