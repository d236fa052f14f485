' Reads and writes the HSA contribution data of a tax return through two stored procedures, and
' keeps read results in an in-memory blocking collection. Get first purges expired items. It then
' serves a cached item whose TaxReturnID matches, or else runs the read procedure, caps the rows
' and caches the result before filtering it per user. Save checks the user's role and row
' permissions, optionally snapshots the old values for a change log, and runs the save procedure.
' It always expires related cache, but writes the change log only after a successful save that has
' changes.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxReturn_HSAContribution
  Public Class API

#Region " CacheList and core cache infrastructure "

    ''' <summary>
    ''' Server, database and login used for every connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared cache of read results. Get both removes expired items and appends new ones, and
    ''' BlockingCollection allows that to happen from several threads.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_HSAContribution"

    ''' <summary>
    ''' True only when exactly one cached item carries this id; no match and a duplicated id both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " SELECT "

    ''' <summary>
    ''' Returns the HSA contribution rows for a tax return, from cache or from the database, passed
    ''' through ApplyLinq with the WebUID. Read failures are reported through the returned item's
    ''' Finalise state rather than thrown.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As DAL.Silos.TaxReturn_HSAContribution.CacheItem

      ' Makes webusername available in finally block
      Dim CompositeUsername As String = Nothing

      ' Starts as a blank request keyed by TaxReturnID. It is replaced by the cached item on a
      ' hit, and otherwise filled and cached below.
      Dim copyCacheItem As New CacheItem(TaxReturnID) With {
        .ProcName = "usp_GetTaxReturn_HSAContribution",
        .RootName = "TaxReturn_HSAContribution",
        .RootDisplayName = "TDO"
      }

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' With row security on, a read without a WebUID is finalised at once with the last
        ' Finalise flag set, and no query runs.
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          copyCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return copyCacheItem
        End If

        ' Obtain current webusername
        ' =================================================================================================================
        If WebUID.HasValue Then
          Dim userResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userResult.Success Then
            copyCacheItem.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage)
            Return copyCacheItem
          Else
            ' Only the first user row is read. The composite user name is passed to every later
            ' Finalise call for this request.
            CompositeUsername = userResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If
        ' =================================================================================================================

        ' Remove expired items from the cache
        ' =================================================================================================================
        For n = 1 To CacheItemList.Count
          ' The loop runs once per item counted when it starts. Each item is taken out and put
          ' back only if its expiry is still in the future, so expired items drop out and live
          ' ones rotate to the end.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        ' =================================================================================================================

        ' Serve data from the cache if available
        ' =================================================================================================================
        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' Treat maxrows and multicaches differently
          ' Find matching itemid that is maxrows
          If cachedItem.IsMaxRows Then

            ' Does the current itemid path match the current one?
            If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
              ' Items are visited in descending expiry order, so when several share a TaxReturnID
              ' the one expiring last is used. It is the cached instance itself, not a copy.
              copyCacheItem = cachedItem
              Exit For
            End If

          Else

            ' Find matching itemid that is not maxrows
            If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
              copyCacheItem = cachedItem
              Exit For
            End If

          End If

        Next
        ' =================================================================================================================

        ' Serve new data
        ' =================================================================================================================
        If copyCacheItem.MasterData Is Nothing Then

          ' An item still without MasterData is treated as a cache miss. Its id is the current
          ' clock ticks, and its timeout, expiry minutes and row cap are read for this procedure
          ' from the data layer settings.
          copyCacheItem.CacheItemID = Date.Now.Ticks
          copyCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_HSAContribution)
          copyCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_HSAContribution)
          copyCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_HSAContribution)

          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim table As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          copyCacheItem.Parameters = copyCacheItem.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' OpenConn signals failure by returning False. Turning that into an exception sends it
            ' to the general catch, so it is finalised like any other error.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = copyCacheItem.QueryTimeout, .CommandText = copyCacheItem.ProcName}
            cmd.Parameters.AddRange(copyCacheItem.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            ' BeginLoadData suspends notifications, index upkeep and constraints while the adapter
            ' fills the table, and EndLoadData restores them.
            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()

            Dim currentRowCount As Integer = table.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, the item is flagged and keeps the
            ' first 500 rows. Exactly 500 rows is not flagged.
            If currentRowCount > copyCacheItem.MaxRows Then
              copyCacheItem.IsMaxRows = True
              table = table.AsEnumerable.Take(copyCacheItem.MaxRows).CopyToDataTable
            End If

            copyCacheItem.MasterData = table
            ' Reached only after a successful fill, so a failed read is never added to the cache.
            ' The item is cached before Finalise runs.
            CacheItemList.Add(copyCacheItem)
            copyCacheItem.Finalise(CompositeUsername, startTicks)

          Catch ex As SqlException
            ' SQL errors go in the fifth Finalise argument, and any other error goes in the
            ' fourth.
            copyCacheItem.Finalise(CompositeUsername, startTicks, , , ex)
          Catch ex As Exception
            copyCacheItem.Finalise(CompositeUsername, startTicks, , ex)
          Finally

            ' Runs on both success and failure, so the connection and adapter are released either
            ' way.
            If Not conn Is Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()

          End Try

          ' A failed database read returns the unfiltered item with its error state, and skips the
          ' max-rows callback and filtering.
          If Not copyCacheItem.Success Then
            Return copyCacheItem
          End If

        End If
        ' =================================================================================================================

        If copyCacheItem.IsMaxRows Then
          ' Raised for cached and freshly read items alike whenever the row cap was hit.
          RENNONOR.HandleDALIsMaxRows?.Invoke(copyCacheItem)
        End If

        ' Per-user filtering happens on the way out, after the item has been found in the cache or
        ' stored in it.
        Return copyCacheItem.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit, including the early returns where the hour glass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

#Region " SAVE "

    ''' <summary>
    ''' Inserts when TaxReturnID is Nothing and updates otherwise, and on success ReturnValue holds
    ''' the saved TaxReturnID. ClientID is not sent to the procedure; it only feeds the row-security
    ''' check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?,
                         HSAContributionYNAnswerID As Integer?,
                         HSAContributionAmt As Decimal?,
                         HSACoverageTypeID As Integer?,
                         WebUID As Integer?,
                         Optional ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

      Dim paramList As New List(Of SqlParameter)

      Dim CompositeUsername As String = Nothing  ' Makes webusername available in finally block

      Dim IsInsert As Boolean = Not TaxReturnID.HasValue

      ' Defaults to the RENNONOR setting. When a WebUID is given, it is replaced by the flag on
      ' that user's row.
      Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog   ' Set by user security to the current developer selected table
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ' InputOutput lets the procedure hand back the id, which is the only source of the new id
        ' on an insert, where the input is Nothing.
        paramList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        paramList.Add(Helpers.ParameterHelper.CreateParameter("HSAContributionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HSAContributionYNAnswerID))
        paramList.Add(Helpers.ParameterHelper.CreateParameter("HSAContributionAmt", SqlDbType.Decimal, ParameterDirection.Input, HSAContributionAmt))
        paramList.Add(Helpers.ParameterHelper.CreateParameter("HSACoverageTypeID", SqlDbType.Int, ParameterDirection.Input, HSACoverageTypeID))
        paramList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim procResult As New DAL.Framework.ProcResult With {
            .ProcName = "usp_SaveTaxReturn_HSAContribution",
            .RootName = "TaxReturn_HSAContribution",
            .Parameters = paramList,
            .ProcType = DAL.Constants.Enums.ProcType.SAVE
        }

        ' =================================================================================================================
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' Same rule as in Get: with row security on, a save without a WebUID is refused before
          ' any write.
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If
        ' =================================================================================================================

        ' Obtain current webusername plus also sets hasChangeLog from the user row
        ' =================================================================================================================
        If WebUID.HasValue Then
          Dim userResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userResult.Success Then
            procResult.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage)
            Return procResult
          Else
            CompositeUsername = userResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            HasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
          End If
          ' The user's role id is checked together with the literal 561. A failed call returns its
          ' error, and an empty result means the role may not edit.
          userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
          If Not userResult.Success Then
            procResult.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage)
            Return procResult
          End If
          If GeneralHelpers.IsEmpty(userResult.Data) Then
            procResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data")
            Return procResult
          End If
          ' Row-security check for the given ClientID. As with the role check, a failed call
          ' returns its error and an empty result returns a permission message.
          userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True)
          If Not userResult.Success Then
            procResult.Finalise(CompositeUsername, Nothing, userResult.ExtendedErrorMessage)
            Return procResult
          End If
          If GeneralHelpers.IsEmpty(userResult.Data) Then
            procResult.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data")
            Return procResult
          End If
        End If
        ' =================================================================================================================

        RENNONOR.ShowDALHourGlass?.Invoke()

        ' Setup change log helper if required
        ' =================================================================================================================
        Dim changeLog As New Helpers.ChangeLogHelper(Not IsInsert)
        Dim rowResult As DAL.Framework.CacheItem = Nothing

        ' Changelog variables
        Dim changeText As String = Nothing
        Dim changeRuleID As Integer? = Nothing

        ' Old values stay Nothing for an insert or when no existing row is found, so the
        ' comparison then runs against Nothing.
        Dim _TaxReturnID As Integer? = Nothing
        Dim _HSAContributionYNAnswerID As Integer? = Nothing
        Dim _HSAContributionAmt As Decimal? = Nothing
        Dim _HSACoverageTypeID As Integer? = Nothing

        ' Fetch existing DO from cache if not an insert
        ' =================================================================================================================
        If HasChangeLog Then

          If Not IsInsert Then

            ' The old row is read through the data layer's Get with the same WebUID, so it may be
            ' served from cache and is filtered for that user.
            rowResult = RENNONOR.DataLayer.TaxReturn_HSAContribution.Get(TaxReturnID, WebUID)
            If Not rowResult.Success Then
              procResult.Finalise(Nothing, Nothing, rowResult.ExtendedErrorMessage)
              Return procResult
            End If

            ' The IsNotEmpty check guards the Rows(0) reads below. If no row is found, the old
            ' values stay Nothing.
            If GeneralHelpers.IsNotEmpty(rowResult.Data) Then

              ' Get values before insert/update
              ' ===============================================================================================================
              _TaxReturnID = rowResult.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              _HSAContributionYNAnswerID = rowResult.Data.Rows(0).Field(Of Integer?)(Fields.HSACONTRIBUTIONYNANSWERID)
              _HSAContributionAmt = rowResult.Data.Rows(0).Field(Of Decimal?)(Fields.HSACONTRIBUTIONAMT)
              _HSACoverageTypeID = rowResult.Data.Rows(0).Field(Of Integer?)(Fields.HSACOVERAGETYPEID)
              ' ===============================================================================================================

            End If

          End If

          ' Compare values before insert/update
          ' ===============================================================================================================
          changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, _TaxReturnID, , , False) '#1
          ' For lookup ids, the display names of both the new and the old YNAnswer are fetched.
          ' SafeRows with ?. yields Nothing when an id has no matching row.
          changeLog.Compare(Of Integer?)("Contributed to HSA?", HSAContributionYNAnswerID, _HSAContributionYNAnswerID, If(HSAContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, HSAContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(_HSAContributionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _HSAContributionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False) '#2
          changeLog.Compare(Of Decimal?)("Amount in USD", HSAContributionAmt, _HSAContributionAmt, , , False) '#3
          ' Same pattern for the coverage type, resolving the new and old ids to names through
          ' HSACoverageType.
          changeLog.Compare(Of Integer?)("Coverage under HDHP?", HSACoverageTypeID, _HSACoverageTypeID, If(HSACoverageTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.HSACoverageType.Get(HSACoverageTypeID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.HSACoverageType.Fields.HSACOVERAGETYPENAME), Nothing), If(_HSACoverageTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.HSACoverageType.Get(_HSACoverageTypeID, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.HSACoverageType.Fields.HSACOVERAGETYPENAME), Nothing), False) '#4
          ' ===============================================================================================================

        End If
        ' =================================================================================================================

        Dim conn As New DAL.Framework.Connection

        ' Taken before the connection opens, so the time passed to Finalise includes connecting.
        Dim startTicks As Long = Date.Now.Ticks
        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          ' The timeout is looked up for the save procedure on each call. The parameters are the
          ' same list that procResult holds.
          Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_HSAContribution), .CommandText = procResult.ProcName}
          cmd.Parameters.AddRange(paramList.ToArray)
          cmd.ExecuteNonQuery()

          ' The procedure must fill @TaxReturnID. A DBNull there is raised as an error, so the
          ' save is finalised as failed even though the command ran.
          If Not cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            procResult.ReturnValue = cmd.Parameters("@TaxReturnID").Value
          Else
            Throw New Exception("No value was returned for TaxReturnID")
          End If

          ' Outside the web context, the save is also recorded in DBWebCacheExpiry for this
          ' procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_HSAContribution)
          End If

          ' Success set here gates the change log in Finally. That log rereads the saved row by
          ' ReturnValue to get TAXRETURNFULLNAME, and records 1 for an insert or 2 for an update.
          procResult.Finalise(CompositeUsername, startTicks)

        Catch sqlEx As SqlException
          ' Errors are finalised rather than thrown, so the Finally block still expires the cache
          ' and the caller sees the failure through Success.
          procResult.Finalise(CompositeUsername, startTicks, , , sqlEx)
        Catch Ex As Exception
          procResult.Finalise(CompositeUsername, startTicks, , Ex)
        Finally

          ' cache should be expired whether save succeeds for fails
          CacheExpiry.ExpireSaveRelatedCache()

          ' add to ChangeLog if neccessary
          If HasChangeLog AndAlso procResult.Success AndAlso changeLog.HasChanges Then

            ' Get potential updated data
            ' ===============================================================================================================
            Dim updatedRowResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_HSAContribution.Get(procResult.ReturnValue, WebUID)

            ' Save changelog
            ' ===============================================================================================================
            RENNONOR.DataLayer.ChangeLog.Save(, If(IsInsert, 1, 2), changeLog.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(updatedRowResult.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), changeRuleID, changeText, Constants.Enums.DBChangeLogKey.TaxReturn_HSAContribution, WebUID)
            ' ===============================================================================================================

          End If

          ' Runs after cache expiry and change logging, whether or not the save succeeded.
          If Not conn Is Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return procResult

      Finally
        ' Hides the hour glass on every exit, including the permission refusals that return before
        ' it was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

End Namespace
