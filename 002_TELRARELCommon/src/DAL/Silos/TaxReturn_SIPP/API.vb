' Reads and saves tax-return SIPP data through two stored procedures, and keeps read results in a
' cache held by each instance. Get checks row security and resolves the calling user, then purges
' expired cache entries. It then reuses a matching cached item or fills a new one from
' usp_GetTaxReturn_SIPP, and finally filters the result with ApplyLinq. Save checks role and row
' permissions, can read the current row through Get to build a change log, runs
' usp_SaveTaxReturn_SIPP, then expires related caches and writes the log. Both methods report
' failures by finalising their result object rather than throwing, and both hide the hourglass on
' every exit.
#Region " Imports "
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
#End Region

Namespace DAL.Silos.TaxReturn_SIPP

  ''' <summary>
  ''' CacheItemList is an instance property, not Shared, so cached reads are shared only among
  ''' callers that reuse the same API instance.
  ''' </summary>
  Public Class API

#Region " Properties & Constructors "

    ''' <summary>
    ''' Set once in the constructor; Get and Save use it to open a new connection for every database
    ''' call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe bag of cached query results; Get purges it by taking items and re-adding only
    ''' those not yet expired, and adds a new item only after a successful fill.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_SIPP"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries the ID; no match and a duplicate ID both
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


#End Region

#Region " Get "

    ''' <summary>
    ''' Get: Get the data and respect the CacheExpirys.
    '''      Linq is used to further filter TaxReturnID and WebUID.
    ''' </summary>
    ''' <param name="TaxReturnID">If TaxReturnID is null or zero then the whole DB table data will be returned</param>
    ''' <param name="WebUID">If WebUID is null or zero then it will be ignored.</param>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
               Optional WebUID As Integer? = Nothing) As CacheItem

      ' Starts as an empty item keyed by the requested TaxReturnID; a cache hit below replaces it,
      ' so the later MasterData check tells a hit from a miss.
      Dim CacheItem As New CacheItem(TaxReturnID)
      CacheItem.ProcName = "usp_GetTaxReturn_SIPP"
      CacheItem.RootName = "TaxReturn_SIPP"
      CacheItem.RootDisplayName = "TDO"

      Dim compositeUsername As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        ' With row security on, a call without a WebUID is finalised with the last flag set and
        ' returned before any cache or database access.
        If RENNONOR.IsRowSecurity AndAlso
            Not WebUID.HasValue Then
          CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return CacheItem
        End If

        If WebUID.HasValue Then

          'Fetch the current user and user role
          Dim currentUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup is reported through the item's error message rather than thrown.
          If Not currentUser.Success Then
            CacheItem.Finalise(compositeUsername, Nothing, currentUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return CacheItem
          End If
          ' Only the first user row is read; its composite username is recorded on the result when
          ' it is finalised.
          compositeUsername = currentUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        End If

        'remove expired cache items first
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Each pass takes one item and puts it back only if it has not expired; the count is
          ' fixed at loop start, so three items with one expired give three takes and two re-adds,
          ' leaving two.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'Existing cache item ?
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' Items are scanned newest expiry first, and the first whose TaxReturnID ExactMatch
          ' accepts wins; WebUID plays no part in the match and is applied only in ApplyLinq.
          If item.IsMaxRows Then
            If item.TaxReturnID.ExactMatch(TaxReturnID) Then
              CacheItem = item
              Exit For
            End If
          Else
            If item.TaxReturnID.ExactMatch(TaxReturnID) Then
              CacheItem = item
              Exit For
            End If
          End If
        Next

        ' A cache hit already has MasterData, so only a miss reaches the database.
        If CacheItem.MasterData Is Nothing Then

          ' The current time in ticks becomes the new item's ID, the value that CacheExists looks
          ' up.
          CacheItem.CacheItemID = DateTime.Now.Ticks

          CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_SIPP)

          CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_SIPP)

          ' MaxRows is nullable; with no value, the comparison after the fill yields Nothing,
          ' which If treats as False, so no rows are trimmed.
          CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_SIPP)


          'get from DB
          Dim dbConnection As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim ds As New DataTable
          ' Taken before the query so Finalise can record when the request started.
          Dim requestTime As Long = DateTime.Now.Ticks

          'so that CacheItem.SQLParameters is used.
          CacheItem.Parameters = CacheItem.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception carrying the connection error, which the general
            ' catch records on the item.
            If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

            cmd = New SqlCommand()
            cmd.Connection = dbConnection.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = CacheItem.QueryTimeout
            cmd.CommandText = CacheItem.ProcName

            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

            da.SelectCommand = cmd

            ds.BeginLoadData()
            da.Fill(ds)
            ds.EndLoadData()

            Dim totalRows As Integer = ds.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
            ' first 500 rows are kept and cached.
            If totalRows > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              ds = ds.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
            End If

            CacheItem.MasterData = ds
            ' Added only after a successful fill, so a failed query is never cached and is retried
            ' on the next call.
            CacheItemList.Add(CacheItem)

            'Extended Cache Item info for debug purposes
            CacheItem.Finalise(compositeUsername,
                         requestTime,
                         Nothing,
                         Nothing,
                         Nothing,
                         False)

          Catch ex As SqlException
            ' SQL errors and other exceptions go to different Finalise arguments, so callers can
            ' tell them apart.
            CacheItem.Finalise(compositeUsername,
                         requestTime,
                         Nothing,
                         Nothing,
                         ex,
                         False)

          Catch ex As Exception
            CacheItem.Finalise(compositeUsername,
                         requestTime,
                         Nothing,
                         ex,
                         Nothing,
                         False)

          Finally
            ' Closing and disposal run whether the fill succeeded or not.
            If Not dbConnection Is Nothing Then dbConnection.CloseConn()
            dbConnection.Dispose()
            da.Dispose()
          End Try
          ' A failed fill is returned as finalised, skipping the max-rows handler and ApplyLinq.
          If Not CacheItem.Success Then Return CacheItem

        End If

        If CacheItem.IsMaxRows Then
          ' Also runs on cache hits, because IsMaxRows is stored on the cached item.
          RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        Return CacheItem.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit, including the early returns that happen before ShowDALHourGlass is
        ' invoked.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

#Region " Save "

    ''' <summary>
    ''' Save create or update the TaxReturn in the DB 
    ''' </summary>
    ''' <param name="TaxReturnID">The ID of the TaxReturn</param>
    ''' <param name="WebUID">The userID saving the data for the CreatedBy/ModifiedBy fields.</param>
    Public Function Save(TaxReturnID As Integer?,
              SIPPYNAnswerID As Integer?,
              SIPPNotes As String,
              WebUID As Integer?,
              Optional ClientID As Integer? = Nothing) As ProcResult

      Dim Params As New List(Of SqlParameter)()
      Dim compositeUsername As String = Nothing
      ' A supplied TaxReturnID marks an update; Nothing marks an insert, and the new ID comes back
      ' through the InputOutput parameter.
      Dim isUpdate As Boolean = TaxReturnID.HasValue
      ' Defaults to the RENNONOR setting; when a WebUID is given, the user's own flag replaces it.
      Dim hasChangeLog = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        'parameters
        Params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        Params.Add(ParameterHelper.CreateParameter("SIPPYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SIPPYNAnswerID))
        Params.Add(ParameterHelper.CreateParameter("SIPPNotes", SqlDbType.VarChar, ParameterDirection.Input, SIPPNotes))
        Params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
        ' Parameters are built before the security checks, so the returned ProcResult carries them
        ' even on an early return.
        Dim ProcResult As New ProcResult With {
            .ProcName = "usp_SaveTaxReturn_SIPP",
            .RootName = "TaxReturn_SIPP",
            .Parameters = Params,
            .ProcType = Constants.Enums.ProcType.SAVE
          }

        ' Same rule as Get: with row security on, no WebUID means the result is finalised with the
        ' last flag set and nothing is written.
        If RENNONOR.IsRowSecurity AndAlso
           Not WebUID.HasValue Then
          ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return ProcResult
        End If

        If WebUID.HasValue Then

          'Fetch the current user and user role
          Dim currentUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not currentUser.Success Then
            ProcResult.Finalise(compositeUsername, Nothing, currentUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If
          compositeUsername = currentUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          hasChangeLog = currentUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          'Does the current user have permission (user role security) to edit this data?
          Dim roleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561,
                                                                                currentUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          ' The role check passes the fixed ID 561 with the user's role ID; a failed call and an
          ' empty result both stop the save.
          If Not roleSecurity.Success Then
            ProcResult.Finalise(compositeUsername, Nothing, roleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If
          If GeneralHelpers.IsEmpty(roleSecurity.Data) Then
            ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If

          'Does the current user have permission (row security) to edit this data?
          roleSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID,
                                                        WebUID,
                                                        True,
                                                        False)
          ' Row security is checked against ClientID, which is Nothing when the caller omits it; a
          ' failed call or an empty result again stops the save.
          If Not roleSecurity.Success Then
            ProcResult.Finalise(compositeUsername, Nothing, roleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If
          If GeneralHelpers.IsEmpty(roleSecurity.Data) Then
            ProcResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If

        End If

        RENNONOR.ShowDALHourGlass?.Invoke()

        'Change log setup - This is the preferred location to comment out change log logic
        Dim changeLog As New ChangeLogHelper(isUpdate, False, False)
        ' Old values stay Nothing for inserts, or when the current row is not found, and are
        ' compared as Nothing.
        Dim currentData As CacheItem = Nothing
        Dim oldTaxReturnID As Integer? = Nothing
        Dim oldSIPPYNAnswerID As Integer? = Nothing
        Dim oldSIPPNotes As String = Nothing

        If hasChangeLog Then
          If isUpdate Then

            ' Old values come through this silo's own Get, so they may come from the cache rather
            ' than a fresh query.
            currentData = RENNONOR.DataLayer.TaxReturn_SIPP.Get(TaxReturnID, WebUID)
            If Not currentData.Success Then
              ProcResult.Finalise(Nothing, Nothing, currentData.ExtendedErrorMessage, Nothing, Nothing, False)
              Return ProcResult
            End If

            If GeneralHelpers.IsNotEmpty(currentData.Data) Then
              oldTaxReturnID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              oldSIPPYNAnswerID = currentData.Data.Rows(0).Field(Of Integer?)(Fields.SIPPYNANSWERID)
              oldSIPPNotes = currentData.Data.Rows(0).Field(Of String)(Fields.SIPPNOTES)
            End If

          End If

          changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
          ' Both answer IDs are also resolved to display names for the log; SafeRows(0)?. yields
          ' Nothing when the lookup finds no row.
          changeLog.Compare(Of Integer?)("Self-Invested Pension Plan (SIPP)?", SIPPYNAnswerID, oldSIPPYNAnswerID, If(SIPPYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, SIPPYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldSIPPYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, oldSIPPYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          changeLog.Compare(Of String)("SIPP Notes", SIPPNotes, oldSIPPNotes, Nothing, Nothing, False)
        End If

        'dbconnection and command
        Dim dbConnection As New Connection
        Dim cmd As SqlCommand

        Dim requestTime As Long = DateTime.Now.Ticks

        Try

          ' A failed open is thrown and caught below, so it ends up on ProcResult rather than
          ' escaping.
          If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

          cmd = New SqlCommand With {
                  .Connection = dbConnection.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_SIPP),
                  .CommandText = ProcResult.ProcName
                }
          cmd.Parameters.AddRange(Params.ToArray)

          cmd.ExecuteNonQuery()

          ' A null output ID raises an exception, so the general catch records a failure instead
          ' of reporting success with no ID.
          If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
          ' The change-log lookup and entry below both key on this returned ID.
          ProcResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value

          ' Only non-web callers record the expiry in DBWebCacheExpiry.
          If Not RENNONOR.IsWeb Then
            'Log that the cache for this silo is out of date (it will be updated next time the data is requested
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_SIPP)
          End If

          ProcResult.Finalise(compositeUsername,
                              requestTime,
                              Nothing,
                              Nothing,
                              Nothing,
                              False)

        Catch ex As SqlException
          ProcResult.Finalise(compositeUsername,
                              requestTime,
                              Nothing,
                              Nothing,
                              ex,
                              False)
        Catch ex As Exception
          ProcResult.Finalise(compositeUsername,
                              requestTime,
                              Nothing,
                              ex,
                              Nothing,
                              False)
        Finally
          ' Related caches expire even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          If hasChangeLog Then
            ' The log is written only after a successful save that has differences; the action
            ' code is 2 for updates and 1 for inserts, and the record's full name comes from a
            ' fresh Get by the returned ID.
            If ProcResult.Success AndAlso
               changeLog.HasChanges Then
              Dim lookup = RENNONOR.DataLayer.TaxReturn_SIPP.Get(ProcResult.ReturnValue, WebUID)
              RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                            If(isUpdate, 2, 1),
                                            changeLog.ChangeText,
                                            ProcResult.ReturnValue,
                                            lookup.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                                            Nothing,
                                            Nothing,
                                            Constants.Enums.DBChangeLogKey.TaxReturn_SIPP,
                                            WebUID,
                                            Nothing,
                                            Nothing)
            End If
          End If 'change log

          If Not dbConnection Is Nothing Then dbConnection.CloseConn()
          ' Runs after the change-log write, so the connection stays open until the Finally block
          ' ends.
          dbConnection.Dispose()
        End Try

        Return ProcResult

      Finally
        ' Runs on every exit; because the hourglass is shown only after the security checks, an
        ' early return hides one that was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function
#End Region

  End Class


End Namespace
