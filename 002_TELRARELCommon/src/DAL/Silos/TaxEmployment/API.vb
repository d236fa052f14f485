' Reads, saves and deletes tax employment rows through stored procedures, and keeps an in-memory
' cache of read results for each instance of the class. Get first checks row security and looks up
' the user. It then drops expired cache entries and reuses a cached item whose TaxEmploymentID
' matches. Only on a miss does it query the database, and it caches only successful results. Save
' and Delete run the same user, role and row security checks before calling their procedures. When
' change logging is on, they capture the values before the change through the data layer's
' TaxEmployment Get and write a change-log entry. Both always expire related cache in their
' Finally blocks.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxEmployment
  Public Class API

    ''' <summary>
    ''' Shared by every Get on this instance; BlockingCollection lets the expiry sweep take and
    ''' re-add items while other callers read it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxEmployment"
    ''' <summary>
    ''' Supplies server, database and login for the connection each method opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Default indexed property: true only when exactly one cached item has this id, so both zero
    ''' matches and duplicate ids give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
      Get
        Dim intCount As Integer

        intCount = (From item In CacheItemList Where item.CacheItemID = id).Count

        Return intCount = 1
      End Get
    End Property


    ''' <summary>
    ''' Returns a cached or freshly queried item for one TaxEmploymentID, then passes it through
    ''' ApplyLinq with the caller's WebUID; WebUID is not part of the cache match.
    ''' </summary>
    Public Function [Get](Optional TaxEmploymentID As Int32? = Nothing,
                          Optional WebUID As Int32? = Nothing) As CacheItem

      ' This fresh item is returned on a miss; a cache hit replaces it, and MasterData still being
      ' Nothing is what later marks the miss.
      Dim result As New CacheItem(TaxEmploymentID)
      result.ProcName = "usp_GetTaxEmployment"
      result.RootName = "TaxEmployment"
      result.RootDisplayName = "TaxEmployment"
      Dim userName As String = Nothing

      ' Stamped on every call, including calls that are then blocked by security.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        '=============================================================================================
        'CACHE MANAGEMENT
        '=============================================================================================
        'If we are using row security and we don't have a WebUID then return nothing
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' Returns before any database or cache work; the outer Finally still runs
          ' HideDALHourGlass.
          result.Finalise(isRowSecurityBlocked:=True)
          Return result
        End If

        If WebUID IsNot Nothing Then
          ' Any failure in the user lookup is passed back in the result; on success the first row
          ' is assumed to exist and supplies the user name for Finalise.
          Dim cur As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          Else
            userName = cur.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        'Delete expired cache items for this query
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Count is read once, so each item present at the start is taken once and re-added only
          ' if its expiry is still in the future; expired items are simply not put back.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Newest expiry first, so when several cached items match, the most recently cached one
        ' wins.
        For Each item As CacheItem In (From ci In CacheItemList
                                       Order By ci.ExpiryDateTime Descending)

          ' Both branches apply the same exact match on TaxEmploymentID, so a truncated (max rows)
          ' item is reused just as a full one.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxEmploymentID, TaxEmploymentID) Then
              result = item
              Exit For
            End If

          Else
            If GeneralHelpers.ExactMatch(item.TaxEmploymentID, TaxEmploymentID) Then
              result = item
              Exit For
            End If

          End If

        Next

        ' Cache miss: configure, query and cache a new item.
        If result.MasterData Is Nothing Then

          ' Ticks give the item a time-based id that CacheExists counts.
          result.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row limit all come from the settings for the
          ' GetTaxEmployment query.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBQuery.GetTaxEmployment)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBQuery.GetTaxEmployment)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBQuery.GetTaxEmployment)

          '=============================================================================================
          'INITIATE DB OBJECTS
          '=============================================================================================
          Dim cn As New Connection
          Dim command As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim dt As New DataTable
          ' Taken before the connection opens and passed to Finalise on every outcome.
          Dim dtFiled As Long = Date.Now.Ticks

          ' Parameters records the same SQLParameters list that is added to the command below.
          result.Parameters = result.SQLParameters

          '=============================================================================================

          Try

            ' Shown only on the miss path; the outer Finally hides it on every exit.
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an ordinary Exception carrying the connection error, which the
            ' general Catch below turns into a failed result.
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            End If

            command = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            command.Parameters.AddRange(result.SQLParameters.ToArray)
            adp.SelectCommand = command

            ' BeginLoadData/EndLoadData turn off notifications, index upkeep and constraints while
            ' Fill loads rows.
            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()

            ' Example: 150 rows with MaxRows 100 sets IsMaxRows and keeps the first 100 rows in a
            ' new table; exactly 100 rows is not truncated.
            If dt.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If

            result.MasterData = dt
            ' Added to the cache before Finalise, and only on this success path, so failed queries
            ' are never cached.
            CacheItemList.Add(result)
            result.Finalise(userName, dtFiled)

          Catch ex As SqlException
            ' SQL errors go in the fifth Finalise argument, kept apart from other exceptions in
            ' the fourth.
            result.Finalise(userName, dtFiled, Nothing, Nothing, ex)

          Catch ex As Exception
            result.Finalise(userName, dtFiled, Nothing, ex)

          Finally
            ' Closes and disposes the connection and adapter whether the fill succeeded or threw.
            If cn IsNot Nothing Then
              cn.CloseConn()
            End If
            cn.Dispose()
            adp.Dispose()

          End Try


          '=====================================================================

          If Not result.Success Then
            ' A failed query returns here, skipping the max-rows hook and ApplyLinq.
            Return result
          End If

        End If

        ' Fires for truncated items whether they came from the cache or were just queried.
        If result.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If

        '-------------------------------------------------------------
        'Pass in WebUID just in case substitution RBAC needs to be applied
        '-------------------------------------------------------------
        Return result.ApplyLinq(WebUID)
      Finally
        ' Runs on every return path, including the early security returns that never showed the
        ' hourglass.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Inserts when TaxEmploymentID is Nothing and updates otherwise; ClientID is used only for the
    ''' row security check and is not sent to the procedure.
    ''' </summary>
    Public Function Save(TaxEmploymentID As Int32?,
                         TaxEmployerID As Int32?,
                         TaxPeriodID As Int32?,
                         IncomeTypeID As Int32?,
                         OtherIncomeTypeName As String,
                         IncomeAmt As Decimal?,
                         TaxAmt As Decimal?,
                         WebUID As Int32?,
                         CurrencyID As Int32?,
                         Optional ClientID As Int32? = Nothing) As ProcResult

      '=============================================================================================
      'INITIATE PARAMETERS
      '=============================================================================================
      Dim parList As New List(Of SqlParameter)
      Dim userName As String = Nothing
      ' The edit/add decision depends only on whether an id was supplied; it picks the
      ' ChangeLogHelper mode and the change-log type.
      Dim isEdit As Boolean = TaxEmploymentID IsNot Nothing
      ' This default holds when no WebUID is given; otherwise the user's own flag replaces it
      ' below.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' InputOutput so the procedure can return the id, which is read back after
        ' ExecuteNonQuery.
        parList.Add(Helpers.ParameterHelper.CreateParameter("TaxEmploymentID", SqlDbType.Int, ParameterDirection.InputOutput, TaxEmploymentID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("TaxPeriodID", SqlDbType.Int, ParameterDirection.Input, TaxPeriodID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("IncomeTypeID", SqlDbType.Int, ParameterDirection.Input, IncomeTypeID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("OtherIncomeTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherIncomeTypeName))
        parList.Add(Helpers.ParameterHelper.CreateParameter("IncomeAmt", SqlDbType.Decimal, ParameterDirection.Input, IncomeAmt))
        parList.Add(Helpers.ParameterHelper.CreateParameter("TaxAmt", SqlDbType.Decimal, ParameterDirection.Input, TaxAmt))
        parList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))

        ' Built before the security checks so that blocked or failed calls still return a result
        ' naming the procedure.
        Dim result As New ProcResult With {.ProcName = "usp_SaveTaxEmployment", .RootName = "TaxEmployment", .Parameters = parList, .ProcType = Enums.ProcType.SAVE}

        '=============================================================================================

        '=============================================================================================
        'CACHE MANAGEMENT
        '=============================================================================================
        'If we are using row security and we don't have a WebUID then return nothing
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' Same row-security gate as Get: without a WebUID nothing is saved.
          result.Finalise(isRowSecurityBlocked:=True)
          Return result
        End If

        If WebUID IsNot Nothing Then
          Dim cur As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          Else
            userName = cur.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            ' The per-user change-log flag overrides the global default for this call.
            hasChangeLog = cur.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
          End If

          ' Role check with the fixed key 561 and the user's role id; an empty result means no
          ' full access and stops the save.
          cur = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cur.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          End If

          If GeneralHelpers.IsEmpty(cur.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing)
            Return result
          End If

          ' Row security for the given ClientID and WebUID; an empty result also stops the save.
          cur = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          End If

          If GeneralHelpers.IsEmpty(cur.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing)
            Return result
          End If

        End If
        '=============================================================================================

        RENNONOR.ShowDALHourGlass?.Invoke()

        '=============================================================================================
        'CHANGE LOG SETUP
        '=============================================================================================
        Dim ch As New Helpers.ChangeLogHelper(isEdit, False, False)

        'Get orginal values for the change log
        Dim data As CacheItem = Nothing
        'Original values
        Dim TaxEmploymentIDOrig As Int32?, TaxEmployerIDOrig As Int32?, TaxPeriodIDOrig As Int32?, IncomeTypeIDOrig As Int32?,
            OtherIncomeTypeNameOrig As String, IncomeAmtOrig As Decimal?, TaxAmtOrig As Decimal?, CurrencyIDOrig As Int32?,
            TaxReturnIDOrig As Int32?, TaxReturnName As String = Nothing

        ' Original values and comparisons are gathered only when change logging is on, so the
        ' extra lookups are skipped otherwise.
        If hasChangeLog Then

          If isEdit Then

            ' Reads the current row before the procedure runs, so the change log compares against
            ' the stored values.
            data = RENNONOR.DataLayer.TaxEmployment.Get(TaxEmploymentID, WebUID)
            If Not data.Success Then
              result.Finalise(Nothing, Nothing, data.ExtendedErrorMessage, Nothing)
              Return result
            Else

              ' If the row is not found, every original stays Nothing and each supplied value is
              ' compared against Nothing, as for an add.
              If GeneralHelpers.IsNotEmpty(data.Data) Then
                TaxEmploymentIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXEMPLOYMENTID)
                TaxEmployerIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXEMPLOYERID)
                TaxPeriodIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXPERIODID)
                IncomeTypeIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.INCOMETYPEID)
                OtherIncomeTypeNameOrig = data.Data.Rows(0).Field(Of String)(Fields.OTHERINCOMETYPENAME)
                IncomeAmtOrig = data.Data.Rows(0).Field(Of Decimal?)(Fields.INCOMEAMT)
                TaxAmtOrig = data.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)
                CurrencyIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.CURRENCYID)
              End If

            End If

          End If

          ' For an add every original is Nothing, so each non-empty input is recorded as a change.
          ch.Compare("TaxEmploymentID", TaxEmploymentID, TaxEmploymentIDOrig)
          ' Ids are resolved to display names on both sides, and the lookup is skipped when that
          ' side's id is Nothing; SafeRows(0)?. gives Nothing when a lookup returns no row.
          ch.Compare("Employer", TaxEmployerID, TaxEmployerIDOrig, If(TaxEmployerID Is Nothing, Nothing, RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxEmployer.Fields.EMPLOYERNAME)), If(TaxEmployerIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxEmployer.Fields.EMPLOYERNAME)))
          ch.Compare("Tax Period", TaxPeriodID, TaxPeriodIDOrig, If(TaxPeriodID Is Nothing, Nothing, RENNONOR.DataLayer.TaxPeriod.Get(TaxPeriodID).Data.SafeRows(0)?.Field(Of String)(TaxPeriod.Fields.TAXPERIODNAME)), If(TaxPeriodIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.TaxPeriod.Get(TaxPeriodIDOrig).Data.SafeRows(0)?.Field(Of String)(TaxPeriod.Fields.TAXPERIODNAME)))
          ch.Compare("Income Type", IncomeTypeID, IncomeTypeIDOrig, If(IncomeTypeID Is Nothing, Nothing, RENNONOR.DataLayer.IncomeType.Get(IncomeTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IncomeType.Fields.INCOMETYPENAME)), If(IncomeTypeIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.IncomeType.Get(IncomeTypeIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(IncomeType.Fields.INCOMETYPENAME)))
          ch.Compare("Other Income Type", OtherIncomeTypeName, OtherIncomeTypeNameOrig)
          ch.Compare("Gross Income", IncomeAmt, IncomeAmtOrig)
          ch.Compare("Tax Withheld", TaxAmt, TaxAmtOrig)
          ' The currency side shows the currency code rather than the id.
          ch.Compare("Currency", CurrencyID, CurrencyIDOrig, If(CurrencyID Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)), If(CurrencyIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(CurrencyIDOrig, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)))

        End If
        '=============================================================================================

        '=============================================================================================
        'EXECUTE PROC
        '=============================================================================================
        Dim cn As New Connection
        Dim command As SqlCommand
        Dim dtFiled As Long = Date.Now.Ticks

        Try

          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          ' The timeout comes from the SaveTaxEmployment query settings.
          command = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBQuery.SaveTaxEmployment), .CommandText = result.ProcName}
          command.Parameters.AddRange(parList.ToArray)
          command.ExecuteNonQuery()


          ' A missing output id is treated as a failure, so ReturnValue is set only when the
          ' procedure returns an id, either the new one or the edited one.
          If command.Parameters("@TaxEmploymentID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxEmploymentID")
          Else
            result.ReturnValue = command.Parameters("@TaxEmploymentID").Value
          End If


          ' Outside the web host, the save is recorded through DBWebCacheExpiry.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBQuery.SaveTaxEmployment)
          End If

          result.Finalise(userName, dtFiled)

        Catch ex As SqlException
          result.Finalise(userName, dtFiled, Nothing, Nothing, ex)

        Catch ex As Exception
          result.Finalise(userName, dtFiled, Nothing, ex)

        Finally
          ' Related cache is expired on every outcome, including failed saves.
          CacheExpiry.ExpireSaveRelatedCache()
          If hasChangeLog Then
            ' A change-log entry is written only when the save succeeded and ChangeLogHelper found
            ' at least one difference.
            If result.Success Then
              If ch.HasChanges Then
                Dim td As CacheItem
                ' Re-reads the saved row by ReturnValue to get the tax return id and tax period
                ' name, which the inputs do not carry.
                td = RENNONOR.DataLayer.TaxEmployment.Get(result.ReturnValue, WebUID)

                TaxReturnIDOrig = td.Data.SafeRows(0)?.Field(Of Int32?)(Fields.TAXRETURNID)
                If TaxReturnIDOrig IsNot Nothing Then
                  TaxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                ' Logged as Add or Edit by isEdit, against the returned id and under
                ' TopLevelKeys.Tax.
                RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                              If(isEdit, Enums.ChangeLogType.Edit, Enums.ChangeLogType.Add),
                                              ch.ChangeText,
                                              result.ReturnValue,
                                              td.Data.SafeRows(0)?.Field(Of String)(Fields.TAXPERIODNAME),
                                              TaxReturnIDOrig,
                                              TaxReturnName,
                                              TopLevelKeys.Tax,
                                              WebUID,
                                              Nothing,
                                              Nothing)
              End If
            End If
          End If

          ' The connection is closed after the change-log work in this Finally.
          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        ' Callers read success, errors and the saved id from this ProcResult.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Deletes one row after the same security checks as Save; when change logging is on, the row's
    ''' values are captured first so the log can describe what was removed.
    ''' </summary>
    Public Function Delete(TaxEmploymentID As Int32?,
                           Optional WebUID As Int32? = Nothing,
                           Optional ClientID As Int32? = Nothing) As ProcResult

      '=============================================================================================
      'INITIATE PARAMETERS
      '=============================================================================================
      Dim parList As New List(Of SqlParameter)
      Dim userName As String = Nothing
      ' Replaced by the user's own flag when a WebUID is given.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Unlike in Save, the id is input only; nothing is read back.
        parList.Add(Helpers.ParameterHelper.CreateParameter("TaxEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxEmploymentID))
        parList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' Created before the checks so every early return still names the procedure.
        Dim result As New Framework.ProcResult With {.ProcName = "usp_DeleteTaxEmployment", .RootName = "TaxEmployment", .Parameters = parList, .ProcType = Enums.ProcType.DELETE}

        '=============================================================================================
        'CACHE MANAGEMENT
        '=============================================================================================
        'If we are using row security and we don't have a WebUID then return nothing
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          result.Finalise(isRowSecurityBlocked:=True)
          Return result
        End If

        ' Same user, role (key 561) and row security gates as Save; any failure or empty result
        ' returns without deleting.
        If WebUID IsNot Nothing Then
          Dim cur As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          Else
            userName = cur.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            hasChangeLog = cur.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
          End If

          cur = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cur.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          End If

          If GeneralHelpers.IsEmpty(cur.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing)
            Return result
          End If

          ' ClientID is used only for this row security check.
          cur = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          If Not cur.Success Then
            result.Finalise(userName, Nothing, cur.ExtendedErrorMessage, Nothing)
            Return result
          End If

          If GeneralHelpers.IsEmpty(cur.Data) Then
            result.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing)
            Return result
          End If
        End If
        '=============================================================================================

        RENNONOR.ShowDALHourGlass?.Invoke()

        '=============================================================================================
        'CHANGE LOG SETUP
        '=============================================================================================
        Dim ch As New Helpers.ChangeLogHelper(False, True, False)

        Dim data As CacheItem = Nothing
        'Original values
        Dim TaxEmploymentIDOrig As Int32?, TaxEmployerIDOrig As Int32?, TaxPeriodIDOrig As Int32?, IncomeTypeIDOrig As Int32?,
            OtherIncomeTypeNameOrig As String, IncomeAmtOrig As Decimal?, TaxAmtOrig As Decimal?, CurrencyIDOrig As Int32?,
            TaxReturnIDOrig As Int32?, TaxReturnName As String = Nothing

        ' The row has to be read before the procedure runs, because it is gone afterwards.
        If hasChangeLog Then
          data = RENNONOR.DataLayer.TaxEmployment.Get(TaxEmploymentID, WebUID)

          If Not data.Success Then
            result.Finalise(Nothing, Nothing, data.ExtendedErrorMessage, Nothing)
            Return result
          End If

          ' SafeRows(0)?. leaves the tax return id Nothing when the row was not found, and the
          ' name lookup is then skipped.
          TaxReturnIDOrig = data.Data.SafeRows(0)?.Field(Of Int32?)(Fields.TAXRETURNID)
          If TaxReturnIDOrig IsNot Nothing Then
            TaxReturnName = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If

          ' Every Compare passes Nothing as the new value, so the change text lists the deleted
          ' values; with no row found, nothing is compared.
          If GeneralHelpers.IsNotEmpty(data.Data) Then
            TaxEmploymentIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXEMPLOYMENTID)
            TaxEmployerIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXEMPLOYERID)
            TaxPeriodIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.TAXPERIODID)
            IncomeTypeIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.INCOMETYPEID)
            OtherIncomeTypeNameOrig = data.Data.Rows(0).Field(Of String)(Fields.OTHERINCOMETYPENAME)
            IncomeAmtOrig = data.Data.Rows(0).Field(Of Decimal?)(Fields.INCOMEAMT)
            TaxAmtOrig = data.Data.Rows(0).Field(Of Decimal?)(Fields.TAXAMT)
            CurrencyIDOrig = data.Data.Rows(0).Field(Of Int32?)(Fields.CURRENCYID)

            ch.Compare("TaxEmploymentID", Nothing, TaxEmploymentIDOrig)
            ch.Compare("Employer", Nothing, TaxEmployerIDOrig, Nothing, If(TaxEmployerIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxEmployer.Fields.EMPLOYERNAME)))
            ch.Compare("Tax Period", Nothing, TaxPeriodIDOrig, Nothing, If(TaxPeriodIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.TaxPeriod.Get(TaxPeriodIDOrig).Data.SafeRows(0)?.Field(Of String)(TaxPeriod.Fields.TAXPERIODNAME)))
            ch.Compare("Income Type", Nothing, IncomeTypeIDOrig, Nothing, If(IncomeTypeIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.IncomeType.Get(IncomeTypeIDOrig, WebUID).Data.SafeRows(0)?.Field(Of String)(IncomeType.Fields.INCOMETYPENAME)))
            ch.Compare("Other Income Type", Nothing, OtherIncomeTypeNameOrig)
            ch.Compare("Gross Income", Nothing, IncomeAmtOrig)
            ch.Compare("Tax Withheld", Nothing, TaxAmtOrig)
            ch.Compare("Currency", Nothing, CurrencyIDOrig, Nothing, If(CurrencyIDOrig Is Nothing, Nothing, RENNONOR.DataLayer.Currency.Get(CurrencyIDOrig, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)))

          End If

        End If
        '=============================================================================================

        '=============================================================================================
        'EXECUTE PROC
        '=============================================================================================
        Dim cn As New Connection
        Dim command As SqlCommand
        Dim dtFiled As Long = Date.Now.Ticks

        Try

          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          ' The timeout comes from the DeleteTaxEmployment query settings.
          command = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBQuery.DeleteTaxEmployment), .CommandText = result.ProcName}
          command.Parameters.AddRange(parList.ToArray)
          command.ExecuteNonQuery()

          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBQuery.DeleteTaxEmployment)
          End If

          ' Inside the Try, so the entry is written only after ExecuteNonQuery returned without an
          ' exception, and only when the row existed before the delete.
          If hasChangeLog Then
            If GeneralHelpers.IsNotEmpty(data.Data) Then
              RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                            Enums.ChangeLogType.Delete,
                                            ch.ChangeText,
                                            TaxEmploymentIDOrig,
                                            data.Data.Rows(0).Field(Of String)(Fields.TAXPERIODNAME),
                                            TaxReturnIDOrig,
                                            TaxReturnName,
                                            TopLevelKeys.Tax,
                                            WebUID,
                                            Nothing,
                                            Nothing)
            End If
          End If

          ' Finalised after the change-log save, so an exception thrown while logging is reported
          ' as the result of this call.
          result.Finalise(userName, dtFiled)

        Catch ex As SqlException
          result.Finalise(userName, dtFiled, Nothing, Nothing, ex)

        Catch ex As Exception
          result.Finalise(userName, dtFiled, Nothing, ex)

        Finally
          ' Related cache is expired on every outcome, before the connection is closed.
          CacheExpiry.ExpireDeleteRelatedCache()

          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        ' Failures are reported in the ProcResult, not thrown to the caller.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function


  End Class

End Namespace
