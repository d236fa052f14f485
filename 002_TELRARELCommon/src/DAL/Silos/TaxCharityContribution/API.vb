' Reads, saves and deletes tax charity contribution rows through three stored procedures, opening
' every connection with the credentials given to the constructor. Get keeps its results in a
' shared in-memory list: it drops expired entries, reuses the matching entry with the latest
' expiry, and otherwise runs the query, trims the result to the configured row limit and adds it
' to the list. Save and Delete first resolve the caller's user name and change-log setting from
' WebUID, and stop unless the role and row security lookups return rows. They then run their
' procedure and expire related caches whatever the outcome. When change logging is on, both read
' the current row through Get before writing, so the change text can hold old and new field
' values.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxCharityContribution
Public Class API

  ''' <summary>
  ''' Set once at construction and used to open a new connection in each of Get, Save and Delete.
  ''' </summary>
  Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

  ''' <summary>
  ''' Shared list of query results that Get both prunes and appends to. A BlockingCollection created
  ''' without arguments wraps a FIFO queue, and the stale-data loop in Get depends on that order.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "TaxCharityContribution"

  ''' <summary>
  ''' True only when exactly one cached entry has the given CacheItemID, so no match and duplicate
  ''' ids both give False. Get sets CacheItemID from Date.Now.Ticks, so the id is a tick count.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Both arguments are optional. When row security is on, WebUID must be present or the call
  ''' returns at once without touching the cache or the database.
  ''' </summary>
  Public Function [Get](Optional TaxCharityContributionID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

    ' Starts as a fresh item for the requested id. It is replaced by a cached entry when one
    ' matches, and the MasterData test below then decides whether the database is queried.
    Dim ReturnSet As CacheItem = New CacheItem(TaxCharityContributionID) With {.ProcName = "usp_GetTaxCharityContribution",
      .RootName = "TaxCharityContribution",
      .RootDisplayName = "TaxCharityContribution"
    }

    Dim Username As String = Nothing

    ' Set before any check runs, so refused and failing calls also update the activity time.
    RENNONOR.LastActivityDateTime = Date.Now

    Try
      'check row security
      If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
        ' In this class Finalise gets True as its last argument only on this row-security refusal,
        ' which records no user, tick or error.
        ReturnSet.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return ReturnSet
      End If

      'get the user name
      If WebUID.HasValue Then
        ' On a failed user lookup, its extended error message becomes this result's error and
        ' nothing else is read.
        Dim Cache As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not Cache.Success Then
          ReturnSet.Finalise(Username, Nothing, Cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        ' The composite user name from the first row is passed to every later Finalise call.
        Username = Cache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      'check for stale data and delete it
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'get index from cache
      'start with the newest first
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' Both branches apply the same ExactMatch test on the id, so a truncated entry is reused
        ' exactly like a full one.
        If item.IsMaxRows Then
          'max rows searches are only valid for not a parameterised get, so only consider those with no parameters sent
          If ExactMatch(item.TaxCharityContributionID, TaxCharityContributionID) Then
            ReturnSet = item
            Exit For
          End If
        Else
          If ExactMatch(item.TaxCharityContributionID, TaxCharityContributionID) Then
            ReturnSet = item
            Exit For
          End If
        End If
      Next

      ' Entries added by this method have MasterData set before they enter the list, so in
      ' practice only an unmatched request reaches the database.
      If ReturnSet.MasterData Is Nothing Then

        'Get info about item data from the business definition
        ReturnSet.CacheItemID = Date.Now.Ticks
        ReturnSet.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxCharityContribution)
        ReturnSet.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxCharityContribution)
        ReturnSet.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxCharityContribution)

        Dim dbConn As New Framework.Connection,
          sCmd As SqlCommand, sDA As New SqlDataAdapter, dt As New DataTable, tick As Long = Date.Now.Ticks
        ReturnSet.Parameters = ReturnSet.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open throws with the connection's own error text, which the general Exception
          ' handler below records.
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                 _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
          sCmd = New SqlCommand With {.Connection = dbConn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = ReturnSet.QueryTimeout,
            .CommandText = ReturnSet.ProcName
          }
          ' The procedure receives the parameters the item builds for the requested id, the same
          ' list stored in Parameters above.
          sCmd.Parameters.AddRange(ReturnSet.SQLParameters.ToArray)
          sDA.SelectCommand = sCmd
          dt.BeginLoadData()
          sDA.Fill(dt)
          dt.EndLoadData()
          ' If MaxRows is Nothing, the nullable comparison yields Nothing, which If treats as
          ' False, so nothing is trimmed. With MaxRows 500 and 501 rows filled, the item is
          ' flagged and keeps the first 500 rows in fill order.
          If dt.Rows.Count > ReturnSet.MaxRows Then
            ReturnSet.IsMaxRows = True
            dt = dt.AsEnumerable.Take(ReturnSet.MaxRows.Value).CopyToDataTable
          End If
          ' The item is stored only after the fill succeeds and MasterData is set, so a failed
          ' query is never cached and the next call queries again.
          ReturnSet.MasterData = dt
          'add the item to the cache
          CacheItemList.Add(ReturnSet)

          'it worked
          ReturnSet.Finalise(Username, tick, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          ' A SqlException goes into a different Finalise argument than other exceptions, so
          ' database errors stay apart from connection and other failures.
          ReturnSet.Finalise(Username, tick, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ReturnSet.Finalise(Username, tick, Nothing, ex, Nothing, False)
        Finally
          ' Runs after both success and failure, closing the connection and disposing it and the
          ' adapter.
          dbConn?.CloseConn()
          dbConn.Dispose()
          sDA.Dispose()
        End Try
        ' On failure the item is returned as it stands, skipping the max-rows handler and
        ' ApplyLinq.
        If Not ReturnSet.Success Then
          Return ReturnSet
        End If

      End If

      ' This is reached for both fresh and reused truncated entries, so the handler fires on every
      ' call that returns one.
      If ReturnSet.IsMaxRows Then
        'give the user the opportunity to display a warning message
        RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnSet)
      End If

      ' The caller receives what ApplyLinq produces from the chosen item for this WebUID.
      Return ReturnSet.ApplyLinq(WebUID)

    Finally

      ' Runs on every exit, including the early security returns made before the hourglass was
      ' shown.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

  ''' <summary>
  ''' ClientID is used only by the row security check. The other values go to
  ''' usp_SaveTaxCharityContribution, with the id sent as InputOutput so the procedure can return
  ''' the saved id.
  ''' </summary>
  Public Function Save(TaxCharityContributionID As Integer?, TaxReturnID As Integer?, CharityName As String, CostAmt As Decimal?, DonationDate As Date?, Notes As String, PropertyAcquiredDate As Date?, CharityAddressID As Integer?, FairMarketValue As Decimal?,
                      Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

    Dim params As New List(Of SqlParameter)
    Dim Username As String = Nothing
    ' True whenever an id is passed. It decides whether the existing row is loaded for the change
    ' log and which of the two codes the log entry gets.
    Dim IsInsert As Boolean = TaxCharityContributionID.HasValue
    ' Global default, replaced by the user's own HASCHANGELOG flag when WebUID is given.
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      'setup params
      params.Add(ParameterHelper.CreateParameter("TaxCharityContributionID", SqlDbType.Int, ParameterDirection.InputOutput, TaxCharityContributionID))
      params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      params.Add(ParameterHelper.CreateParameter("CharityName", SqlDbType.VarChar, ParameterDirection.Input, CharityName))
      params.Add(ParameterHelper.CreateParameter("CostAmt", SqlDbType.Decimal, ParameterDirection.Input, CostAmt))
      params.Add(ParameterHelper.CreateParameter("DonationDate", SqlDbType.Date, ParameterDirection.Input, DonationDate))
      params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      params.Add(ParameterHelper.CreateParameter("PropertyAcquiredDate", SqlDbType.Date, ParameterDirection.Input, PropertyAcquiredDate))
      params.Add(ParameterHelper.CreateParameter("CharityAddressID", SqlDbType.Int, ParameterDirection.Input, CharityAddressID))
      params.Add(ParameterHelper.CreateParameter("FairMarketValue", SqlDbType.Decimal, ParameterDirection.Input, FairMarketValue))
      params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      ' Built before the security checks, so even a refusal returns a result naming the procedure
      ' and its parameters.
      Dim ReturnSet As New ProcResult With {.ProcName = "usp_SaveTaxCharityContribution",
        .RootName = "TaxCharityContribution",
        .Parameters = params,
        .ProcType = Enums.ProcType.SAVE
      }

      'check row security
      If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
        ReturnSet.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return ReturnSet
      End If

      'get the user name
      If WebUID.HasValue Then
        Dim cache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        Username = cache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        ' The per-user change-log flag replaces the global default read above.
        HasChangeLog = cache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        '-checkrole-
        cache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        ' The role lookup uses the fixed value 561 with the user's role id. An empty result is not
        ' an error: it refuses the save with a role-permission message.
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        If IsEmpty(cache.Data) Then
          ReturnSet.Finalise(Username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return ReturnSet
        End If

        '-checkrow-
        cache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        ' Row security is checked for ClientID and WebUID. An empty result refuses the save with a
        ' row-permission message.
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        If IsEmpty(cache.Data) Then
          ReturnSet.Finalise(Username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return ReturnSet
        End If

      End If

      ' Set only just before the connection opens, so Finalise gets a tick taken after all the
      ' change-log lookups.
      Dim tick As Long

      ' Shown only once every security check has passed. The outer Finally hides it on every exit.
      RENNONOR.ShowDALHourGlass?.Invoke()

      'logging
      Dim sl As New ChangeLogHelper(IsInsert, False, False)

      'get the existing record if it exists and write to sl
      Dim cg As CacheItem = Nothing,
        TaxCharityContributionID_o As Integer? = Nothing,
        TaxReturnID_o As Integer? = Nothing,
        CharityName_o As String = Nothing,
        CostAmt_o As Decimal? = Nothing,
        DonationDate_o As Date? = Nothing,
        Notes_o As String = Nothing,
        PropertyAcquiredDate_o As Date? = Nothing,
        CharityAddressID_o As Integer? = Nothing,
        FairMarketValue_o As Decimal? = Nothing

      ' Old values stay Nothing unless an id was passed and its row was found. In that case every
      ' field is compared against Nothing.
      If HasChangeLog Then
        If IsInsert Then
          ' Reads through this class's Get, so the old values can come from a cached entry that
          ' has not yet expired rather than from a fresh query.
          cg = RENNONOR.DataLayer.TaxCharityContribution.Get(TaxCharityContributionID, WebUID)
          ' A failed read ends the save before the procedure runs, and no user name is recorded on
          ' this path.
          If Not cg.Success Then
            ReturnSet.Finalise(Nothing, Nothing, cg.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ReturnSet
          End If
          If IsNotEmpty(cg.Data) Then
            TaxCharityContributionID_o = cg.Data.Rows(0).Field(Of Integer?)(Fields.TAXCHARITYCONTRIBUTIONID)
            TaxReturnID_o = cg.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            CharityName_o = cg.Data.Rows(0).Field(Of String)(Fields.CHARITYNAME)
            CostAmt_o = cg.Data.Rows(0).Field(Of Decimal?)(Fields.COSTAMT)
            DonationDate_o = cg.Data.Rows(0).Field(Of Date?)(Fields.DONATIONDATE)
            Notes_o = cg.Data.Rows(0).Field(Of String)(Fields.NOTES)
            PropertyAcquiredDate_o = cg.Data.Rows(0).Field(Of Date?)(Fields.PROPERTYACQUIREDDATE)
            CharityAddressID_o = cg.Data.Rows(0).Field(Of Integer?)(Fields.CHARITYADDRESSID)
            FairMarketValue_o = cg.Data.Rows(0).Field(Of Decimal?)(Fields.FAIRMARKETVALUE)
          End If
        End If
        ' Each Compare pairs the new value with the old one under a display label. The two date
        ' fields pass True as the last argument, all others False.
        sl.Compare(Of Integer?)("TaxCharityContributionID", TaxCharityContributionID, TaxCharityContributionID_o, Nothing, Nothing, False)
        sl.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnID_o, Nothing, Nothing, False)
        sl.Compare(Of String)("Charity Name", CharityName, CharityName_o, Nothing, Nothing, False)
        sl.Compare(Of Decimal?)("Cost Amt", CostAmt, CostAmt_o, Nothing, Nothing, False)
        sl.Compare(Of Date?)("Donation Date", DonationDate, DonationDate_o, Nothing, Nothing, True)
        sl.Compare(Of String)("Notes", Notes, Notes_o, Nothing, Nothing, False)
        sl.Compare(Of Date?)("Property Acquired Date", PropertyAcquiredDate, PropertyAcquiredDate_o, Nothing, Nothing, True)
        ' For the address, the readable full address of both the new and the old id is looked up,
        ' each only when that id has a value. The ?. operator yields Nothing whenever SafeRows
        ' returns Nothing.
        sl.Compare(Of Integer?)("CharityAddressID", CharityAddressID, CharityAddressID_o, If(CharityAddressID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(CharityAddressID, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), If(CharityAddressID_o.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(CharityAddressID_o, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), False)
        sl.Compare(Of Decimal?)("Fair Market Value", FairMarketValue, FairMarketValue_o, Nothing, Nothing, False)

      End If

      Dim dbConn As New Framework.Connection, sCmd As SqlCommand

      tick = Date.Now.Ticks

      Try

        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                               _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
        sCmd = New SqlCommand With {.Connection = dbConn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxCharityContribution),
          .CommandText = ReturnSet.ProcName
        }

        sCmd.Parameters.AddRange(params.ToArray)
        sCmd.ExecuteNonQuery()
        ' The procedure must write the id back into the InputOutput parameter. A DBNull there
        ' throws, and the general handler records the save as failed.
        If sCmd.Parameters("@TaxCharityContributionID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxCharityContributionID")
        End If
        ' ReturnValue holds the saved id, which is used below to reload the row for the change
        ' log.
        ReturnSet.ReturnValue = sCmd.Parameters("@TaxCharityContributionID").Value
        ' A web cache expiry for this procedure is recorded only when IsWeb is False.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxCharityContribution) '-webcacheexpiry-
        End If

        ReturnSet.Finalise(Username, tick, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ReturnSet.Finalise(Username, tick, Nothing, Nothing, ex, False)

      Catch ex As Exception
        ReturnSet.Finalise(Username, tick, Nothing, ex, Nothing, False)

      Finally
        ' Related caches expire even when the save failed, because this runs in the Finally.
        CacheExpiry.ExpireSaveRelatedCache()
        'log
        If HasChangeLog AndAlso ReturnSet.Success AndAlso sl.HasChanges Then
          ' Runs only after a successful save that changed something. The row is reloaded by the
          ' returned id to get its display name and its tax return's name, and IsInsert picks code
          ' 2 or 1.
          Dim cg_changeLog As CacheItem = RENNONOR.DataLayer.TaxCharityContribution.Get(ReturnSet.ReturnValue, WebUID)
          Dim TaxReturnID_c As Nullable(Of Integer) = GeneralHelpers.SafeRows(cg_changeLog.Data, 0)?.Field(Of Nullable(Of Integer))(Fields.TAXRETURNID)
          Dim TaxReturn As String = Nothing
          If TaxReturnID_c.HasValue Then
            TaxReturn = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID_c, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsInsert, 2, 1), sl.ChangeText, ReturnSet.ReturnValue, GeneralHelpers.SafeRows(cg_changeLog.Data, 0)?.Field(Of String)(Fields.CONTRIBUTIONFULLNAME), TaxReturnID_c, TaxReturn, Enums.DBChangeLogKey.TaxCharityContribution, WebUID, Nothing, Nothing)
        End If
        ' The connection is closed and disposed after the change log is written, whatever the
        ' outcome.
        dbConn?.CloseConn() : dbConn.Dispose()
      End Try

      ' By this point the inner Finally has already expired caches and written any change log.
      Return ReturnSet

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' Runs the same security checks as Save, then loads the row so the change log can list its last
  ''' values before removal.
  ''' </summary>
  Public Function Delete(TaxCharityContributionID As Integer?,
                         Optional WebUID As Integer? = Nothing,
                         Optional ClientID As Integer? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

    Dim params As New List(Of SqlParameter)
    Dim Username As String = Nothing
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' Both parameters are input only; no id comes back from the delete.
      params.Add(ParameterHelper.CreateParameter("TaxCharityContributionID", SqlDbType.Int, ParameterDirection.Input, TaxCharityContributionID))
      params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim ReturnSet As New ProcResult With {.ProcName = "usp_DeleteTaxCharityContribution",
        .RootName = "TaxCharityContribution",
        .Parameters = params,
        .ProcType = Enums.ProcType.DELETE
      }

      'check row security
      If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
        ReturnSet.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return ReturnSet
      End If

      'get the user name
      If WebUID.HasValue Then
        Dim cache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        Username = cache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        HasChangeLog = cache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        '-checkrole-
        cache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        If IsEmpty(cache.Data) Then
          ReturnSet.Finalise(Username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return ReturnSet
        End If

        '-checkrow-
        cache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not cache.Success Then
          ReturnSet.Finalise(Username, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        If IsEmpty(cache.Data) Then
          ReturnSet.Finalise(Username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return ReturnSet
        End If

      End If

      RENNONOR.ShowDALHourGlass?.Invoke()

      'logging
      Dim sl As New ChangeLogHelper(False, True, False)

      'get the existing record if it exists and write to sl
      Dim cg As CacheItem = Nothing,
        TaxCharityContributionID_l As Integer? = Nothing,
        TaxReturnID_l As Integer? = Nothing,
        TaxReturn As String = Nothing,
        CharityName_l As String = Nothing,
        CostAmt_l As Decimal? = Nothing,
        DonationDate_l As Date? = Nothing,
        Notes_l As String = Nothing,
        PropertyAcquiredDate_l As Date? = Nothing,
        CharityAddressID_l As Integer? = Nothing,
        FairMarketValue_l As Decimal? = Nothing

      ' When change logging is on, a failed read of the row cancels the delete before the
      ' procedure runs.
      If HasChangeLog Then
        cg = RENNONOR.DataLayer.TaxCharityContribution.Get(TaxCharityContributionID, WebUID)
        If Not cg.Success Then
          ReturnSet.Finalise(Nothing, Nothing, cg.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ReturnSet
        End If
        ' SafeRows with ?. lets the tax return lookup proceed even when the row was not found,
        ' leaving the name Nothing.
        TaxReturnID_l = GeneralHelpers.SafeRows(cg.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
        If TaxReturnID_l.HasValue Then
          TaxReturn = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID_l, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
        End If
        ' Change text is produced only for a found row. Each field is compared with Nothing as its
        ' new value, so the text lists the deleted values.
        If IsNotEmpty(cg.Data) Then
          TaxCharityContributionID_l = cg.Data.Rows(0).Field(Of Integer?)(Fields.TAXCHARITYCONTRIBUTIONID)
          TaxReturnID_l = cg.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
          CharityName_l = cg.Data.Rows(0).Field(Of String)(Fields.CHARITYNAME)
          CostAmt_l = cg.Data.Rows(0).Field(Of Decimal?)(Fields.COSTAMT)
          DonationDate_l = cg.Data.Rows(0).Field(Of Date?)(Fields.DONATIONDATE)
          Notes_l = cg.Data.Rows(0).Field(Of String)(Fields.NOTES)
          PropertyAcquiredDate_l = cg.Data.Rows(0).Field(Of Date?)(Fields.PROPERTYACQUIREDDATE)
          CharityAddressID_l = cg.Data.Rows(0).Field(Of Integer?)(Fields.CHARITYADDRESSID)
          FairMarketValue_l = cg.Data.Rows(0).Field(Of Decimal?)(Fields.FAIRMARKETVALUE)
          sl.Compare(Of Integer?)("TaxCharityContributionID", Nothing, TaxCharityContributionID_l, Nothing, Nothing, False)
          sl.Compare(Of Integer?)("TaxReturnID", Nothing, TaxReturnID_l, Nothing, Nothing, False)
          sl.Compare(Of String)("Charity Name", Nothing, CharityName_l, Nothing, Nothing, False)
          sl.Compare(Of Decimal?)("Cost Amt", Nothing, CostAmt_l, Nothing, Nothing, False)
          sl.Compare(Of Date?)("Donation Date", Nothing, DonationDate_l, Nothing, Nothing, True)
          sl.Compare(Of String)("Notes", Nothing, Notes_l, Nothing, Nothing, False)
          sl.Compare(Of Date?)("Property Acquired Date", Nothing, PropertyAcquiredDate_l, Nothing, Nothing, True)
          ' Only the old address text is looked up, because a deleted row has no new address.
          sl.Compare(Of Integer?)("CharityAddressID", Nothing, CharityAddressID_l, Nothing, If(CharityAddressID_l.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Address.Get(CharityAddressID_l, WebUID).Data, 0)?.Field(Of String)(Address.Fields.FULLADDRESS), Nothing), False)
          sl.Compare(Of Decimal?)("Fair Market Value", Nothing, FairMarketValue_l, Nothing, Nothing, False)
        End If
      End If

      Dim dbConn As New Framework.Connection, sCmd As SqlCommand

      Dim tick As Long = Date.Now.Ticks

      Try

        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                               _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
        sCmd = New SqlCommand With {.Connection = dbConn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxCharityContribution),
          .CommandText = ReturnSet.ProcName
        }

        sCmd.Parameters.AddRange(params.ToArray)
        sCmd.ExecuteNonQuery()
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxCharityContribution) '-webcacheexpiry-
        End If
        ' AndAlso keeps cg, which is Nothing when logging is off, from being read. The entry is
        ' written only after the delete ran without throwing and only for a found row, using the
        ' row's display name.
        If HasChangeLog AndAlso IsNotEmpty(cg.Data) Then
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, sl.ChangeText, TaxCharityContributionID_l, cg.Data.Rows(0).Field(Of String)(Fields.CONTRIBUTIONFULLNAME), TaxReturnID_l, TaxReturn, Enums.DBChangeLogKey.TaxCharityContribution, WebUID, Nothing, Nothing)
        End If
        ReturnSet.Finalise(Username, tick, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ReturnSet.Finalise(Username, tick, Nothing, Nothing, ex, False)

      Catch ex As Exception
        ReturnSet.Finalise(Username, tick, Nothing, ex, Nothing, False)

      Finally
        ' Delete-related caches expire whatever the outcome, before the connection is closed.
        CacheExpiry.ExpireDeleteRelatedCache()
        dbConn?.CloseConn() : dbConn.Dispose()
      End Try

      ' Returned after the inner Finally, with the outer Finally still to hide the hourglass.
      Return ReturnSet

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
