' Reads and saves tax return start records through stored procedures, and keeps query results in
' an in-memory cache with expiry. Get first checks who the web user is, then drops expired cache
' entries and looks for a cached item with the same TaxReturnID. Only on a miss does it query the
' database, trim the rows to a limit and cache the result. Save runs the role and row security
' checks and builds a change log by comparing the incoming values with the stored record. It then
' executes the save procedure, expires related caches and writes the change log entry after a
' successful save. Both methods show the hourglass callback before database work and hide it in a
' Finally, so it is hidden on every return path.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_Start

Public Class API

  ''' <summary>
  ''' Cache of earlier Get results, shared by every call on this instance. Get removes expired
  ''' entries from it and only adds items whose query succeeded; BlockingCollection allows
  ''' concurrent take and add.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_Start"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this ID; an ID held twice also gives False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Connection details used by both Get and Save for every connection they open.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Returns the cached item for TaxReturnID when a live one exists, otherwise a freshly queried
  ''' one; either way the result passes through ApplyLinq for the given web user.
  ''' </summary>
  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim item As New CacheItem(TaxReturnID) With {
        .ProcName = "usp_GetTaxReturn_Start",
        .RootName = "TaxReturn_Start",
        .RootDisplayName = "TDO"
    }
    ' Stays Nothing unless a web user is looked up; it is passed to every Finalise call.
    Dim CompositeUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      '  First check if a web user is required
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' With row security on, a call without a web user is finalised with the final flag set and
        ' returned without running any query.
        item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return item
      End If
      If WebUID.HasValue Then
        Dim wuItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not wuItem.Success Then
          item.Finalise(CompositeUserName, Nothing, wuItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return item
        Else
          ' Takes the user name from the first row of the security lookup, so a successful lookup
          ' must return at least one row.
          CompositeUserName = wuItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If
      ' The loop bound is read once, so each item present at the start is taken once. An item goes
      ' back into the collection only while its ExpiryDateTime is still in the future, so expired
      ' entries are dropped here.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next
      ' Searches the entries with the latest expiry first, so the newest of several entries for
      ' one ID wins. Whether or not an entry was truncated by MaxRows, it is used only on an
      ' ExactMatch of TaxReturnID.
      For Each TDOitem As CacheItem In CacheItemList.OrderByDescending(Function(itm) itm.ExpiryDateTime)
        If TDOitem.IsMaxRows Then
          If TDOitem.TaxReturnID.ExactMatch(TaxReturnID) Then
            item = TDOitem
            Exit For
          Else
            Continue For
          End If
        End If
        If TDOitem.TaxReturnID.ExactMatch(TaxReturnID) Then
          item = TDOitem
          Exit For
        End If
      Next
      ' MasterData is still Nothing when no cached entry matched, because the new item at the top
      ' has not been loaded yet.
      If item.MasterData Is Nothing Then
        ' The tick count of the current time serves as this entry's cache ID, which CacheExists
        ' looks up.
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(CacheTypes.TaxReturn_Start)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(CacheTypes.TaxReturn_Start)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(CacheTypes.TaxReturn_Start)
        Dim de As New Connection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = Date.Now.Ticks
        ' Parameters records the same SQL parameters that are added to the command below.
        item.Parameters = item.SQLParameters
        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          If Not de.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(de.ConnectionError)
          cmd = New SqlCommand With {
            .Connection = de.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName
          }
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          ' For example, with MaxRows 500 and 620 rows returned, only the first 500 are kept and
          ' IsMaxRows is set. Later calls reuse a truncated entry only for an exact ID match.
          If dt.Rows.Count > item.MaxRows Then
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
          End If
          item.MasterData = dt
          ' The item is cached before Finalise, and only on this success path; a failed query is
          ' never cached.
          CacheItemList.Add(item)
          item.Finalise(CompositeUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch SEx As SqlException
          item.Finalise(CompositeUserName, startTicks, Nothing, Nothing, SEx, False)
        Catch ex As Exception
          item.Finalise(CompositeUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' Runs whether the query succeeded or threw, so the connection and adapter are released
          ' on every path.
          de?.CloseConn()
          de.Dispose()
          da.Dispose()
        End Try
        If Not item.Success Then
          Return item
        End If
      End If
      ' A truncated result triggers the optional HandleDALIsMaxRows callback, whether it came from
      ' the cache or a new query.
      If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
      Return item.ApplyLinq(WebUID)
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Saves one tax return start record through usp_SaveTaxReturn_Start and returns a ProcResult
  ''' whose ReturnValue holds the TaxReturnID that the procedure sends back.
  ''' </summary>
  Public Function Save(TaxReturnID As Integer?, ClientID As Integer?, TaxYear As Integer?, ProformaYNAnswerID As Integer?, ValidateBirthDate As Date?, CompositeValidateSocialSecurityNo As String, CopyFromYNAnswerID As Integer?, FromTaxReturnID As Integer?, CountryID As Integer?, ConsentYNAnswerID As Integer?, Optional WebUID As Integer? = Nothing) As ProcResult

    Dim l As New List(Of SqlParameter)
    Dim CompositeUserName As String = Nothing
    ' True when a TaxReturnID is supplied. It decides whether the stored record is loaded for the
    ' comparison and selects 2 or 1 as the change log action.
    Dim IsInsert As Boolean = TaxReturnID.HasValue
    ' Starts from the global setting; a web user's own HASCHANGELOG value replaces it further
    ' down.
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      ' TaxReturnID is InputOutput so the procedure can return the ID of the saved row, which is
      ' read back after the call.
      l.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      l.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
      l.Add(Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear))
      l.Add(Helpers.ParameterHelper.CreateParameter("ProformaYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ProformaYNAnswerID))
      l.Add(Helpers.ParameterHelper.CreateParameter("ValidateBirthDate", SqlDbType.Date, ParameterDirection.Input, ValidateBirthDate))
      l.Add(Helpers.ParameterHelper.CreateParameter("CompositeValidateSocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, CompositeValidateSocialSecurityNo))
      l.Add(Helpers.ParameterHelper.CreateParameter("CopyFromYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CopyFromYNAnswerID))
      l.Add(Helpers.ParameterHelper.CreateParameter("FromTaxReturnID", SqlDbType.Int, ParameterDirection.Input, FromTaxReturnID))
      l.Add(Helpers.ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
      l.Add(Helpers.ParameterHelper.CreateParameter("ConsentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ConsentYNAnswerID))
      l.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim r As New ProcResult With {
          .ProcName = "usp_SaveTaxReturn_Start",
          .RootName = "TaxReturn_Start",
          .Parameters = l,
          .ProcType = Constants.Enums.ProcType.SAVE
        }

      '  First check if a web user is required
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' As in Get, with row security on and no web user, the result is finalised with the final
        ' flag set and nothing is saved.
        r.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return r
      End If
      '  Now get the web user details if there is one
      If WebUID.HasValue Then
        Dim wuItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not wuItem.Success Then
          r.Finalise(CompositeUserName, Nothing, wuItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return r
        Else
          CompositeUserName = wuItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          HasChangeLog = wuItem.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
        End If
        ' The role check passes only when the lookup succeeds and returns rows; empty data means
        ' no permission to edit.
        Dim role As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, wuItem.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
        If Not role.Success Then
          r.Finalise(CompositeUserName, Nothing, role.ExtendedErrorMessage, Nothing, Nothing, False)
          Return r
        ElseIf role.Data.IsEmpty Then
          r.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return r
        End If
        ' Row security is checked against the target ClientID for this web user, and empty data
        ' refuses the save.
        Dim rowSecurity As Framework.CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not rowSecurity.Success Then
          r.Finalise(CompositeUserName, Nothing, rowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
          Return r
        ElseIf rowSecurity.Data.IsEmpty Then
          r.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return r
        End If
      End If
      ' The hourglass is shown only after all security checks have passed; the outer Finally hides
      ' it in every case.
      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim ch As New Helpers.ChangeLogHelper(IsInsert, False, False)
      Dim TaxReturnStartItem As CacheItem = Nothing
      ' iParentID and sParentName are never assigned here, so the change log always gets Nothing
      ' for the parent.
      Dim iParentID As Integer? = Nothing
      Dim sParentName As String = Nothing
      Dim iTaxReturnID As Integer? = Nothing
      Dim iClientID As Integer? = Nothing
      Dim iTaxYear As Integer? = Nothing
      Dim iProformaYNAnswerID As Integer? = Nothing
      Dim iValidateBirthDate As Date? = Nothing
      Dim sCompositeValidateSocialSecurityNo As String = Nothing
      Dim iCopyFromYNAnswerID As Integer? = Nothing
      Dim iFromTaxReturnID As Integer? = Nothing
      Dim iCountryID As Integer? = Nothing
      Dim iConsentYNAnswerID As Integer? = Nothing
      If HasChangeLog Then
        If IsInsert Then
          ' Loads the current stored values through this silo's cached Get so each field can be
          ' compared with the incoming value.
          TaxReturnStartItem = RENNONOR.DataLayer.TaxReturn_Start.Get(TaxReturnID, WebUID)
          If Not TaxReturnStartItem.Success Then
            r.Finalise(Nothing, Nothing, TaxReturnStartItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return r
          End If
          ' With no stored row, every previous value stays Nothing, so each supplied field shows
          ' up as new in the comparison.
          If TaxReturnStartItem.Data.IsNotEmpty Then
            iTaxReturnID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.TAXRETURNID)
            iClientID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.CLIENTID)
            iTaxYear = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.TAXYEAR)
            iProformaYNAnswerID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.PROFORMAYNANSWERID)
            iValidateBirthDate = TaxReturnStartItem.Data.Rows(0).Field(Of Date?)(Silos.TaxReturn_Start.Fields.VALIDATEBIRTHDATE)
            sCompositeValidateSocialSecurityNo = TaxReturnStartItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_Start.Fields.COMPOSITEVALIDATESOCIALSECURITYNO)
            iCopyFromYNAnswerID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.COPYFROMYNANSWERID)
            iFromTaxReturnID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.FROMTAXRETURNID)
            iCountryID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.COUNTRYID)
            iConsentYNAnswerID = TaxReturnStartItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_Start.Fields.CONSENTYNANSWERID)
          End If
        End If
        ch.Compare(NameOf(TaxReturnID), TaxReturnID, iTaxReturnID, Nothing, Nothing, False)
        ' For ID fields, display names for both the new and the old value are looked up in their
        ' own silos. SafeRows(0)?. gives Nothing instead of failing when a lookup returns no row.
        ch.Compare("Client", ClientID, iClientID, If(ClientID.HasValue, RENNONOR.DataLayer.Client.Get(ClientID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME), Nothing), If(iClientID.HasValue, RENNONOR.DataLayer.Client.Get(iClientID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Client.Fields.CLIENTNAME), Nothing), False)
        ch.Compare("Tax Year", TaxYear, iTaxYear, Nothing, Nothing, False)
        ch.Compare("Use Proforma Data?", ProformaYNAnswerID, iProformaYNAnswerID, If(ProformaYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ProformaYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(iProformaYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, iProformaYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
        ch.Compare("Validate Birth Date", ValidateBirthDate, iValidateBirthDate, Nothing, Nothing, True)
        ch.Compare("Validate Social Security No", CompositeValidateSocialSecurityNo, sCompositeValidateSocialSecurityNo, Nothing, Nothing, False)
        ch.Compare("Copy From Tax Return?", CopyFromYNAnswerID, iCopyFromYNAnswerID, If(CopyFromYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, CopyFromYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(iCopyFromYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, iCopyFromYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
        ch.Compare("From Tax Return", FromTaxReturnID, iFromTaxReturnID, If(FromTaxReturnID.HasValue, RENNONOR.DataLayer.TaxReturn_Simple.Get(FromTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME), Nothing), If(iFromTaxReturnID.HasValue, RENNONOR.DataLayer.TaxReturn_Simple.Get(iFromTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME), Nothing), False)
        ch.Compare("Country", CountryID, iCountryID, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), Nothing), If(iCountryID.HasValue, RENNONOR.DataLayer.Country.Get(iCountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), Nothing), False)
        ch.Compare("Consent?", ConsentYNAnswerID, iConsentYNAnswerID, If(ConsentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ConsentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(iConsentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, iConsentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
      End If
      Dim de As New Connection
      Dim cmd As SqlCommand
      Dim startTicks As Long = Date.Now.Ticks
      Try
        If Not de.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(de.ConnectionError)
        cmd = New SqlCommand With {
          .Connection = de.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(CacheTypes.TaxReturn_StartSave),
          .CommandText = r.ProcName
        }
        cmd.Parameters.AddRange(l.ToArray)
        cmd.ExecuteNonQuery()
        ' A save that returns no ID counts as a failure, so ReturnValue is never DBNull on
        ' success.
        If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
        r.ReturnValue = cmd.Parameters("@TaxReturnID").Value
        If Not RENNONOR.IsWeb Then
          ' Outside the web host, the save is also recorded against TaxReturn_StartSave in
          ' DBWebCacheExpiry.
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(CacheTypes.TaxReturn_StartSave)
        End If
        r.Finalise(CompositeUserName, startTicks, Nothing, Nothing, Nothing, False)

      Catch SEx As SqlException
        r.Finalise(CompositeUserName, startTicks, Nothing, Nothing, SEx, False)
      Catch ex As Exception
        r.Finalise(CompositeUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' Related caches are expired even when the save failed, since this runs in Finally.
        CacheExpiry.ExpireSaveRelatedCache()
        ' A change log entry is written only after a successful save that actually changed
        ' something. The saved record is fetched again by the returned ID to get its full name for
        ' the entry.
        If HasChangeLog AndAlso r.Success AndAlso ch.HasChanges Then
          Dim SavedTaxReturnStartItem As CacheItem = RENNONOR.DataLayer.TaxReturn_Start.Get(r.ReturnValue, WebUID)
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsInsert, 2, 1), ch.ChangeText, r.ReturnValue, SavedTaxReturnStartItem.Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_Start.Fields.TAXRETURNFULLNAME), iParentID, sParentName, ChangeLogTypes.TaxReturn_Start, WebUID, Nothing, Nothing)
        End If
        ' The connection is closed after the change log work, then disposed.
        de?.CloseConn()
        de.Dispose()
      End Try
      Return r
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try


  End Function

End Class

End Namespace
