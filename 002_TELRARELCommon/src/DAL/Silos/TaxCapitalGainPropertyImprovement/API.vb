' Reads, saves and deletes tax capital gain property improvement rows through three stored
' procedures, with an in-memory cache for reads and change logging for writes. Get drops expired
' entries from the shared CacheItemList, reuses the newest entry whose ID matches, and otherwise
' fills a DataTable from usp_GetTaxCapitalGainPropertyImprovement, trims it to MaxRows and caches
' it. When a WebUID is given, Save and Delete first run the same security chain: user lookup, role
' full-access check, then row security for ClientID. After that they capture before values for the
' change log, run their procedure, expire related cache and may write a change-log entry. Each
' public method stamps LastActivityDateTime on entry, calls HideDALHourGlass on every exit through
' a Finally, and reports the outcome through Finalise on a CacheItem or ProcResult.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxCapitalGainPropertyImprovement
  Public Class API
    ''' <summary>
    ''' Set once in the constructor and passed to every OpenConn call, so all three methods connect
    ''' to the same server and database with the same login.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. BlockingCollection allows concurrent TryTake and
    ''' Add, which the expiry sweep in Get relies on when it removes and re-adds items.
    ''' </summary>
    Friend Property CacheItemList() As Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName() As String

    ''' <summary>
    ''' Matches on CacheItemID, which Get sets to the Date.Now.Ticks value taken when the item was
    ''' loaded, not on the record ID. The result is True only when exactly one cached item has that
    ''' ID, so a duplicate ID gives False just as a missing one does.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Creates an empty cache, so the first Get on a new instance always goes to the database.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)

      Me.CacheItemList = New Collections.Concurrent.BlockingCollection(Of CacheItem)
      Me.CacheName = "TaxCapitalGainPropertyImprovement"

      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the cached or freshly loaded rows for an optional record ID. Passing no ID is a
    ''' distinct cache key: ExactMatch compares the cached ID against the requested one, including
    ''' Nothing.
    ''' </summary>
    Public Function [Get](
        Optional TaxCapitalGainPropertyImprovementID As Integer? = Nothing,
        Optional WebUID As Integer? = Nothing
    ) As CacheItem

      ' Starts as an uncached item with MasterData unset. If the cache search below finds a match
      ' this variable is replaced; otherwise the item itself is loaded and added to the cache.
      Dim item As New CacheItem(TaxCapitalGainPropertyImprovementID)
      item.ProcName = "usp_GetTaxCapitalGainPropertyImprovement"
      item.RootName = "TaxCapitalGainPropertyImprovement"
      item.RootDisplayName = "TaxCapitalGainPropertyImprovement"

      Dim user As String = Nothing

      ' Stamped before any check, so calls that are refused by the security checks still count as
      ' activity.
      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' With row security on, a call without WebUID returns at once through Finalise with its
        ' last flag set. Neither the cache nor the database is touched.
        If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return item
        End If

        If WebUID.HasValue Then

          ' Gets the caller's security record. Its first row supplies the composite user name,
          ' which is passed to every later Finalise call.
          Dim dbUserSecurity As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not dbUserSecurity.Success Then
            ' On a failed lookup the lookup's own extended error message is copied onto the
            ' result, and nothing is read from cache or database.
            item.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return item
          End If

          ' Rows(0) assumes that a successful security lookup returns at least one row.
          user = dbUserSecurity.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        End If

        ' remove any expired items
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' The loop runs Count times and each pass takes one item and puts it back only if it has
          ' not expired, so every item present at the start is checked once. Example: with three
          ' items, one expired, three passes re-add two and the list ends with two.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' get the most recently cached record first in case of multiples but select last to whittle down if theres less records. Some optimisation shit
        For Each cacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
          ' Items are searched newest expiry first, so when several cached entries match the same
          ' ID, the one loaded most recently wins.
          If cacheItem.IsMaxRows AndAlso Not Helpers.GeneralHelpers.ExactMatch(cacheItem.TaxCapitalGainPropertyImprovementID, TaxCapitalGainPropertyImprovementID) Then Continue For
          ' Exit For stops at the first match. A hit leaves MasterData set, which makes the load
          ' block below skip the database.
          If Helpers.GeneralHelpers.ExactMatch(cacheItem.TaxCapitalGainPropertyImprovementID, TaxCapitalGainPropertyImprovementID) Then
            item = cacheItem
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached item matched, so this block runs once
        ' per cache miss.
        If item.MasterData Is Nothing Then

          ' start the timer. item will be populated from the sp. assume it was successful
          item.CacheItemID = Date.Now.Ticks
          ' Timeout, cache lifetime and row cap are looked up per procedure through the DBProcData
          ' enum, so changing them needs no edit here.
          item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement)
          item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement)
          item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement)

          Dim connection As New Framework.Connection
          Dim sqlCmd As SqlCommand
          Dim sqlAdaptor As New SqlDataAdapter
          Dim dt As New DataTable

          ' Start mark taken before the connection opens; each Finalise in this block receives it.
          Dim dtStart As Long = Date.Now.Ticks
          item.Parameters = item.SQLParameters

          Try
            ' The hourglass is shown only on a cache miss, but the outer Finally hides it on every
            ' path, cache hits and early returns included.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open is turned into an exception carrying ConnectionError, so it reaches
            ' the generic Catch and is recorded through Finalise like any other failure.
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
            sqlCmd = New SqlCommand With {
                .Connection = connection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = item.QueryTimeout,
                .CommandText = item.ProcName
              }
            sqlCmd.Parameters.AddRange(item.SQLParameters.ToArray)
            sqlAdaptor.SelectCommand = sqlCmd

            ' BeginLoadData suspends notifications, index maintenance and constraints while Fill
            ' loads rows; EndLoadData turns them back on.
            dt.BeginLoadData()
            sqlAdaptor.Fill(dt)
            dt.EndLoadData()


            ' truncate the datatable if maxrows are set
            If dt.Rows.Count > item.MaxRows Then
              item.IsMaxRows = True
              dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
            End If

            item.MasterData = dt

            ' Only a successful fill reaches this line, so items that hit an exception are never
            ' cached and the next Get retries the database.
            CacheItemList.Add(item)

            item.Finalise(user, dtStart, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' SQL errors and other exceptions go into different Finalise arguments, so the result
            ' can tell them apart.
            item.Finalise(user, dtStart, Nothing, Nothing, ex, False)
          Catch ex As Exception
            item.Finalise(user, dtStart, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether Fill succeeded or threw, so the connection and adapter are released on
            ' every path.
            connection?.CloseConn()
            connection.Dispose()
            sqlAdaptor.Dispose()
          End Try

          ' if an exception happened dont continue
          If Not item.Success Then Return item

        End If

        ' handle what IsMaxRows are needed for
        If item.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)

        ' Fresh and cached items both pass through ApplyLinq with the caller's WebUID before being
        ' returned.
        Return item.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit from Get, including the early security returns.
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try


    End Function

    ''' <summary>
    ''' Inserts or updates one improvement row through usp_SaveTaxCapitalGainPropertyImprovement.
    ''' The record ID comes back in ProcResult.ReturnValue.
    ''' </summary>
    Public Function Save(
      ByVal TaxCapitalGainPropertyImprovementID As Integer?,
      ByVal TaxCapitalGainPropertyID As Integer?,
      ByVal ImprovementTypeID As Integer?,
      ByVal OtherImprovementText As String,
      ByVal CurrencyID As Integer?,
      ByVal ImprovementAmt As Decimal?,
      ByVal ImprovementDate As Date?,
      ByVal WebUID As Integer?,
Optional      ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim params As New List(Of SqlParameter)
      Dim user As String = Nothing

      Dim IsNew As Boolean = TaxCapitalGainPropertyImprovementID.HasValue

      ' is changelog on?
      Dim changeLog As Boolean = Helpers.RENNONOR.HasChangeLog

      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' InputOutput lets the procedure write the saved row's ID back into this parameter. It is
        ' read after ExecuteNonQuery.
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyImprovementID", SqlDbType.Int, ParameterDirection.InputOutput, TaxCapitalGainPropertyImprovementID))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ImprovementTypeID", SqlDbType.Int, ParameterDirection.Input, ImprovementTypeID))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("OtherImprovementText", SqlDbType.VarChar, ParameterDirection.Input, OtherImprovementText))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ImprovementAmt", SqlDbType.Decimal, ParameterDirection.Input, ImprovementAmt))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ImprovementDate", SqlDbType.Date, ParameterDirection.Input, ImprovementDate))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' Built before the security checks so that every early return still carries the procedure
        ' name, root name and parameters.
        Dim procResult As New Framework.ProcResult With {
        .ProcName = "usp_SaveTaxCapitalGainPropertyImprovement",
        .RootName = "TaxCapitalGainPropertyImprovement",
        .Parameters = params,
        .ProcType = Constants.Enums.ProcType.SAVE
      }

        If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If


        If WebUID.HasValue Then

          Dim dbUserSecurity As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          user = dbUserSecurity.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' The per-user flag decides whether before values are fetched and whether a change-log
          ' entry is written after the save.
          changeLog = dbUserSecurity.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Asks for full access on the fixed value 561 for the user's role. An empty result means
          ' refusal, and the method returns with the role-permission message.
          dbUserSecurity = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserSecurity.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If Helpers.GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
            procResult.Finalise(user, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

          ' Row security is checked against ClientID. An empty result refuses the save with the
          ' row-permission message before any change is made.
          dbUserSecurity = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If Helpers.GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
            procResult.Finalise(user, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

        End If


        ' Shown only after all security checks pass; the outer Finally hides it on every exit.
        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim change As New DAL.Helpers.ChangeLogHelper(IsNew, False, False)

        Dim oldData As CacheItem = Nothing

        Dim oldTaxCapitalGainPropertyImprovementID As Integer? = Nothing
        Dim oldTaxCapitalGainPropertyID As Integer? = Nothing
        Dim oldImprovementTypeID As Integer? = Nothing
        Dim oldOtherImprovementText As String = Nothing
        Dim oldCurrencyID As Integer? = Nothing
        Dim oldImprovementAmt As Decimal? = Nothing
        Dim oldImprovementDate As Date? = Nothing

        If changeLog Then

          If IsNew Then

            ' Reads the stored row for the passed ID before saving so each Compare below has
            ' before values. If no row comes back, the old values stay Nothing. A failed read
            ' stops the save entirely.
            oldData = Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Get(TaxCapitalGainPropertyImprovementID, WebUID)

            If Not oldData.Success Then
              procResult.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
              Return procResult
            End If

            If Helpers.GeneralHelpers.IsNotEmpty(oldData.Data) Then

              oldTaxCapitalGainPropertyImprovementID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID)

              oldTaxCapitalGainPropertyID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID)

              oldImprovementTypeID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.IMPROVEMENTTYPEID)

              oldOtherImprovementText = oldData.Data.Rows(0).Field(Of String)(Fields.OTHERIMPROVEMENTTEXT)

              oldCurrencyID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)

              oldImprovementAmt = oldData.Data.Rows(0).Field(Of Decimal?)(Fields.IMPROVEMENTAMT)

              oldImprovementDate = oldData.Data.Rows(0).Field(Of Date?)(Fields.IMPROVEMENTDATE)

            End If
          End If


          ' Each Compare takes a label, the new value, the old value, and display text for each
          ' side. ChangeText and HasChanges later depend on these calls.
          change.Compare(Of Integer?)("TaxCapitalGainPropertyImprovementID",
                                      TaxCapitalGainPropertyImprovementID,
                                      oldTaxCapitalGainPropertyImprovementID,
                                      Nothing,
                                      Nothing,
                                      False)

          ' For lookup fields the display text is fetched only when the ID has a value.
          ' SafeRows(0)? gives Nothing when the lookup returns no row, so a missing property
          ' records a blank name instead of throwing.
          change.Compare(Of Integer?)("Property",
                                      TaxCapitalGainPropertyID,
                                      oldTaxCapitalGainPropertyID,
                                      If(TaxCapitalGainPropertyID.HasValue, Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(TaxCapitalGainPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing),
                                      If(oldTaxCapitalGainPropertyID.HasValue, Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(oldTaxCapitalGainPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing),
                                      False)

          change.Compare(Of Integer?)("Improvement Type",
                                      ImprovementTypeID,
                                      oldImprovementTypeID,
                                      If(ImprovementTypeID.HasValue, Helpers.RENNONOR.DataLayer.ImprovementType.Get(ImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing),
                                      If(oldImprovementTypeID.HasValue, Helpers.RENNONOR.DataLayer.ImprovementType.Get(oldImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing),
                                      False)

          change.Compare(Of String)("Other Description",
                                      OtherImprovementText,
                                      oldOtherImprovementText,
                                      Nothing,
                                      Nothing,
                                      False)

          change.Compare(Of Integer?)("Currency",
                                      CurrencyID,
                                      oldCurrencyID,
                                      If(CurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing),
                                      If(oldCurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing),
                                      False)

          change.Compare(Of Decimal?)("Improvement//Amount",
                                      ImprovementAmt,
                                      oldImprovementAmt,
                                      Nothing,
                                      Nothing,
                                      False)

          ' Only this last Compare passes True as its final argument; the earlier ones pass False.
          change.Compare(Of Date?)("Improvement Date",
                                      ImprovementDate,
                                      oldImprovementDate,
                                      Nothing,
                                      Nothing,
                                      True)

        End If

        Dim connection As New Framework.Connection
        Dim sqlCmd As SqlCommand
        Dim dtStart As Long = Date.Now.Ticks

        Try
          ' Same pattern as Get: a failed open is raised so that the generic Catch records it
          ' through Finalise.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
          sqlCmd = New SqlCommand With {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxCapitalGainPropertyImprovement),
              .CommandText = procResult.ProcName
          }
          sqlCmd.Parameters.AddRange(params.ToArray)

          sqlCmd.ExecuteNonQuery()

          ' A DBNull output ID is treated as a failure. ReturnValue stays unset and no change-log
          ' entry is written.
          If sqlCmd.Parameters("@TaxCapitalGainPropertyImprovementID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxCapitalGainPropertyImprovementID")
          End If
          procResult.ReturnValue = sqlCmd.Parameters("@TaxCapitalGainPropertyImprovementID").Value

          ' Outside the web context, this procedure's enum is saved to DBWebCacheExpiry after each
          ' successful save.
          If Not Helpers.RENNONOR.IsWeb Then
            Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxCapitalGainPropertyImprovement)
          End If

          procResult.Finalise(user, dtStart, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          procResult.Finalise(user, dtStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          procResult.Finalise(user, dtStart, Nothing, ex, Nothing, False)
        Finally

          ' Runs in Finally, so related cache is expired even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          ' A log entry needs all three: logging on, a successful save, and at least one recorded
          ' difference. Example: re-saving identical values gives HasChanges False and nothing is
          ' logged.
          If changeLog AndAlso procResult.Success AndAlso change.HasChanges Then

            ' Re-reads the saved row by the returned ID to get its tax return and full name for
            ' the log entry.
            Dim newData As CacheItem = Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Get(procResult.ReturnValue, WebUID)

            Dim newTaxReturnID = newData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)

            Dim newTaxReturnFullName As String = Nothing

            If newTaxReturnID.HasValue Then
              newTaxReturnFullName = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If

            ' The change type passed is 2 or 1 depending on IsNew. The record ID is the value the
            ' procedure returned, not the one passed in.
            Helpers.RENNONOR.DataLayer.ChangeLog.Save(
                Nothing,
                If(IsNew, 2, 1),
                change.ChangeText,
                procResult.ReturnValue,
                newData.Data.SafeRows(0)?.Field(Of String)(Fields.PROPERTYIMPROVEMENTFULLNAME),
                newTaxReturnID,
                newTaxReturnFullName,
                Constants.Enums.DBChangeLogKey.TaxCapitalGainPropertyImprovement,
                WebUID,
                Nothing,
                Nothing)
          End If

          ' Closed only after the change-log work, which runs its own Get calls, so this
          ' connection stays open through it.
          connection?.CloseConn()
          connection.Dispose()
        End Try

        ' Whichever Finalise ran in the inner block decides the result; exceptions from that block
        ' never propagate.
        Return procResult

      Finally
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try


    End Function

    ''' <summary>
    ''' Deletes one improvement row through usp_DeleteTaxCapitalGainPropertyImprovement. Before the
    ''' delete runs, the row's current values are captured for the change log.
    ''' </summary>
    Public Function Delete(
        ByVal TaxCapitalGainPropertyImprovementID As Integer?,
        Optional WebUID As Integer? = Nothing,
Optional      ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim params As New List(Of SqlParameter)
      Dim user As String = Nothing

      ' is changelog on?
      Dim changeLog As Boolean = Helpers.RENNONOR.HasChangeLog
      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Plain Input here, unlike Save, because the delete procedure returns nothing that is read
        ' back.
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyImprovementID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyImprovementID))

        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim procResult As New Framework.ProcResult With {
        .ProcName = "usp_DeleteTaxCapitalGainPropertyImprovement",
        .RootName = "TaxCapitalGainPropertyImprovement",
        .Parameters = params,
        .ProcType = Constants.Enums.ProcType.DELETE
      }

        If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If

        If WebUID.HasValue Then

          Dim dbUserSecurity As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          user = dbUserSecurity.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          changeLog = dbUserSecurity.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Delete uses the same role and row security checks as Save, with the same refusal
          ' messages.
          dbUserSecurity = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserSecurity.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If Helpers.GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
            procResult.Finalise(user, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

          dbUserSecurity = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          If Not dbUserSecurity.Success Then
            procResult.Finalise(user, Nothing, dbUserSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If Helpers.GeneralHelpers.IsEmpty(dbUserSecurity.Data) Then
            procResult.Finalise(user, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

        End If

        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        ' The ChangeLogHelper flags differ from Save's, which passes IsNew as the first flag.
        Dim change As New DAL.Helpers.ChangeLogHelper(False, True, False)

        Dim oldData As CacheItem = Nothing

        Dim oldTaxCapitalGainPropertyImprovementID As Integer? = Nothing
        Dim oldTaxCapitalGainPropertyID As Integer? = Nothing
        Dim oldTaxReturnID As Integer? = Nothing
        Dim oldTaxReturnFullName As String = Nothing

        Dim oldOtherImprovementText As String = Nothing
        Dim oldCurrencyID As Integer? = Nothing
        Dim oldImprovementAmt As Decimal? = Nothing
        Dim oldImprovementDate As Date? = Nothing

        Dim oldImprovementTypeID As Integer? = Nothing

        If changeLog Then

          ' The row has to be read before the delete, because afterwards there is nothing left to
          ' describe. A failed read cancels the delete.
          oldData = Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Get(TaxCapitalGainPropertyImprovementID, WebUID)

          If Not oldData.Success Then
            procResult.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          ' SafeRows(0)? lets this run before the emptiness check: a missing row simply leaves
          ' oldTaxReturnID as Nothing.
          oldTaxReturnID = oldData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)

          If oldTaxReturnID.HasValue Then
            oldTaxReturnFullName = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(oldTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If

          ' Compares are recorded only when the row exists. Each one passes Nothing as the new
          ' value, so every field is logged as removed.
          If Helpers.GeneralHelpers.IsNotEmpty(oldData.Data) Then

            oldTaxCapitalGainPropertyImprovementID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID)

            oldTaxCapitalGainPropertyID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID)

            oldImprovementTypeID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.IMPROVEMENTTYPEID)

            oldOtherImprovementText = oldData.Data.Rows(0).Field(Of String)(Fields.OTHERIMPROVEMENTTEXT)

            oldCurrencyID = oldData.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)

            oldImprovementAmt = oldData.Data.Rows(0).Field(Of Decimal?)(Fields.IMPROVEMENTAMT)

            oldImprovementDate = oldData.Data.Rows(0).Field(Of Date?)(Fields.IMPROVEMENTDATE)

            change.Compare(Of Integer?)("TaxCapitalGainPropertyImprovementID",
                                        Nothing,
                                        oldTaxCapitalGainPropertyImprovementID,
                                        Nothing,
                                        Nothing,
                                        False)

            change.Compare(Of Integer?)("Property",
                                        Nothing,
                                        oldTaxCapitalGainPropertyID,
                                        Nothing,
                                        If(oldTaxCapitalGainPropertyID.HasValue, Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(oldTaxCapitalGainPropertyID, Nothing, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME), Nothing),
                                        False)

            change.Compare(Of Integer?)("Improvement Type",
                                        Nothing,
                                        oldImprovementTypeID,
                                        Nothing,
                                        If(oldImprovementTypeID.HasValue, Helpers.RENNONOR.DataLayer.ImprovementType.Get(oldImprovementTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.ImprovementType.Fields.IMPROVEMENTTYPENAME), Nothing),
                                        False)

            change.Compare(Of String)("Other Description",
                                        Nothing,
                                        oldOtherImprovementText,
                                        Nothing,
                                        Nothing,
                                        False)

            change.Compare(Of Integer?)("Currency",
                                        Nothing,
                                        oldCurrencyID,
                                        Nothing,
                                        If(oldCurrencyID.HasValue, Helpers.RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), Nothing),
                                        False)

            change.Compare(Of Decimal?)("Improvement//Amount",
                                        Nothing,
                                        oldImprovementAmt,
                                        Nothing,
                                        Nothing,
                                        False)

            change.Compare(Of Date?)("Improvement Date",
                                        Nothing,
                                        oldImprovementDate,
                                        Nothing,
                                        Nothing,
                                        True)

          End If

        End If

        Dim connection As New Framework.Connection
        Dim dtStart As Long = Date.Now.Ticks

        Try
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
          Dim sqlCmd As New SqlCommand With {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxCapitalGainPropertyImprovement),
              .CommandText = procResult.ProcName
          }
          sqlCmd.Parameters.AddRange(params.ToArray)
          ' The procedure's result is not checked, so deleting an ID that no longer exists still
          ' reaches Finalise as success.
          sqlCmd.ExecuteNonQuery()

          If Not Helpers.RENNONOR.IsWeb Then
            Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxCapitalGainPropertyImprovement)
          End If

          ' AndAlso short-circuits, so oldData is only dereferenced when change logging is on and
          ' oldData was loaded above. An empty old row writes no entry.
          If changeLog AndAlso Helpers.GeneralHelpers.IsNotEmpty(oldData.Data) Then
            ' The entry is written inside the same Try as the delete and uses values captured
            ' beforehand, because the row is gone by now.
            Helpers.RENNONOR.DataLayer.ChangeLog.Save(
              Nothing,
              Constants.Enums.ChangeLogType.D,
              change.ChangeText,
              oldTaxCapitalGainPropertyImprovementID,
              oldData.Data.Rows(0).Field(Of String)(Fields.PROPERTYIMPROVEMENTFULLNAME),
              oldTaxReturnID,
              oldTaxReturnFullName,
              Constants.Enums.DBChangeLogKey.TaxCapitalGainPropertyImprovement,
              WebUID,
              Nothing,
              Nothing)
          End If

          procResult.Finalise(user, dtStart, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          procResult.Finalise(user, dtStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          procResult.Finalise(user, dtStart, Nothing, ex, Nothing, False)
        Finally

          ' Runs in Finally, so related cache is expired whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()

          connection?.CloseConn()
          connection.Dispose()
        End Try

        Return procResult

      Finally
        ' Hides the hourglass on every exit, including early security returns where it was never
        ' shown.
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try


    End Function


  End Class



End Namespace
