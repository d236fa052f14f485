' Reads and saves the correspondence address of a tax return through two stored procedures, and
' keeps read results in an in-memory cache for each instance. Get checks row security and the
' user, drops expired cache entries and reuses a cached entry whose TaxReturnID matches. Otherwise
' it runs the read procedure, trims the rows to MaxRows, caches the result and returns what
' ApplyLinq gives for the caller. Save checks the user, role and row permissions and, when a
' change log is on, builds change text against the earlier values read through the data layer's
' Get. It then runs the save procedure, expires related caches and writes the change log. Every
' public call updates RENNONOR.LastActivityDateTime, and HideDALHourGlass runs in an outer
' Finally, so it runs on every exit.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CorrespondenceAddress
Public Class API


  ''' <summary>
  ''' True only when exactly one cached item carries this ID, so no match and duplicate IDs both
  ''' give False; as the default property it can be read as api(id).
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Get's purge pass takes and re-adds items from this collection; items stay here until a later
  ''' Get finds them expired.
  ''' </summary>
  Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName() As String = "TaxReturn_CorrespondenceAddress"
  ''' <summary>
  ''' Supplies the server, database and login for every connection that Get and Save open.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  ''' <summary>
  ''' A fresh CacheItem is seeded with TaxReturnID; its SQLParameters are what the read procedure
  ''' receives when the cache has no match.
  ''' </summary>
  Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
    Dim resultItem As New CacheItem(TaxReturnID)
    resultItem.ProcName = "usp_GetTaxReturn_CorrespondenceAddress"
    resultItem.RootName = "TaxReturn_CorrespondenceAddress"
    resultItem.RootDisplayName = "TDO"


    Dim strCompositeUserName As String = Nothing
    ' Updated before any check, so calls that are rejected straight away still count as activity.
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' With row security on, a call without WebUID is finalised at once with the last flag True,
      ' and no query or cache lookup runs.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return resultItem
      End If

      If WebUID.HasValue Then
        ' If the user lookup fails, its ExtendedErrorMessage becomes this result's error.
        Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userCacheItem.Success Then
          resultItem.Finalise(strCompositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return resultItem
        End If

        ' Row 0 is read directly once Success is True; the composite user name is passed to every
        ' later Finalise.
        strCompositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      'Remove all out of date items from the cache - a task can then be scheduled to periodically call this
      For n = 1 To CacheItemList.Count
        ' The loop runs Count times, counted once at the start, and takes one item each time,
        ' putting it back only if it has not expired; with 3 items and 1 expired, there are 3
        ' takes and 2 re-adds.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Items are checked latest ExpiryDateTime first, so when several entries match, the one that
      ' expires last is used.
      For Each cacheItemCurrent As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
        If cacheItemCurrent.IsMaxRows Then
          'If a MaxRows result, then check for exact match 
          If GeneralHelpers.ExactMatch(cacheItemCurrent.TaxReturnID, TaxReturnID) Then
              resultItem = cacheItemCurrent
              Exit For
            End If
        ElseIf GeneralHelpers.ExactMatch(cacheItemCurrent.TaxReturnID, TaxReturnID) Then
            resultItem = cacheItemCurrent
            Exit For
        End If
      Next

      ' MasterData is still Nothing only when no cached entry was chosen, because cached entries
      ' get their table before they are added.
      If resultItem.MasterData Is Nothing Then
        ' The current tick count becomes the ID that CacheExists looks up.
        resultItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, expiry minutes and row cap all come from settings for this procedure in the
        ' data layer.
        resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_CorrespondenceAddress)
        resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_CorrespondenceAddress)
        resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_CorrespondenceAddress)

        Dim cxn As New Connection
        ' crc starts as the current tick count and goes to Finalise on every outcome of this
        ' query.
        Dim cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable, crc As Long = DateTime.Now.Ticks
        resultItem.Parameters = resultItem.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open becomes an exception, so the general Catch below finalises it like any
          ' other error.
          If Not cxn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cxn.ConnectionError)

          cmd = New SqlCommand With {.Connection = cxn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}
          cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
          da.SelectCommand = cmd
          ' BeginLoadData and EndLoadData wrap the Fill, so notifications and constraints are held
          ' off while rows load.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          Dim intCount As Integer = dt.Rows.Count
          ' When MaxRows has no value, the comparison is not True, so nothing is trimmed; with
          ' MaxRows 500 and 650 rows, only the first 500 are kept and IsMaxRows is set.
          If intCount > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            dt = dt.AsEnumerable().Take(resultItem.MaxRows.Value).CopyToDataTable
          End If

          resultItem.MasterData = dt
          ' Only a successful fill reaches this line, so failed queries are never cached.
          CacheItemList.Add(resultItem)
          resultItem.Finalise(strCompositeUserName, crc, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' SqlExceptions go in a different argument from other exceptions, so Finalise can tell
          ' them apart.
          resultItem.Finalise(strCompositeUserName, crc, Nothing, Nothing, ex, False)

        Catch ex As Exception
          resultItem.Finalise(strCompositeUserName, crc, Nothing, ex, Nothing, False)

        Finally
          ' Runs on success and failure, so the connection and adapter are released even when Fill
          ' throws.
          cxn?.CloseConn()
          cxn.Dispose()
          da.Dispose()
        End Try

        ' A failed query returns here, skipping both the MaxRows handler and ApplyLinq.
        If Not resultItem.Success Then Return resultItem
      End If

      ' IsMaxRows stays on a cached item, so a cache hit on trimmed data raises the handler again.
      If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
      ' The caller gets ApplyLinq's result for this WebUID.
      Return resultItem.ApplyLinq(WebUID)

    Finally
      ' Runs on every exit, including the early security returns made before the hourglass was
      ' shown.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

  ''' <summary>
  ''' A TaxReturnID with a value means an update; Nothing means an insert, with the new ID read back
  ''' from the procedure.
  ''' </summary>
  Public Function Save(ByVal TaxReturnID As Integer?, ByVal CorrespondenceAddressYNAnswerID As Integer?, ByVal CorrespondenceTown As String, ByVal CorrespondenceCountryID As Integer?, ByVal CorrespondenceCounty As String, ByVal CorrespondenceUSStateID As Integer?, ByVal CorrespondencePostCode As String, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal CorrespondenceApartmentNo As String = Nothing, Optional ByVal CorrespondenceStreetAddress As String = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
    Dim listParams As New List(Of SqlParameter)
    Dim strCompositeUserName As String = Nothing
    Dim blnIsUpdate As Boolean = TaxReturnID.HasValue
    ' This is the default setting; when a WebUID is given, the user's own HASCHANGELOG flag
    ' replaces it.
    Dim blnHasChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' InputOutput lets the procedure write the saved ID back into this parameter, which is read
      ' after execution.
      listParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceAddressYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CorrespondenceAddressYNAnswerID))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceTown", SqlDbType.VarChar, ParameterDirection.Input, CorrespondenceTown))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceCountryID", SqlDbType.Int, ParameterDirection.Input, CorrespondenceCountryID))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceCounty", SqlDbType.VarChar, ParameterDirection.Input, CorrespondenceCounty))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceUSStateID", SqlDbType.Int, ParameterDirection.Input, CorrespondenceUSStateID))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondencePostCode", SqlDbType.VarChar, ParameterDirection.Input, CorrespondencePostCode))
      ' ClientID is not sent to the procedure; it is used only in the row security check.
      listParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceApartmentNo", SqlDbType.VarChar, ParameterDirection.Input, CorrespondenceApartmentNo))
      listParams.Add(ParameterHelper.CreateParameter("CorrespondenceStreetAddress", SqlDbType.VarChar, ParameterDirection.Input, CorrespondenceStreetAddress))

      ' Built before the security checks, so early returns still carry the procedure name and
      ' parameters.
      Dim item As New ProcResult With {.ProcName = "usp_SaveTaxReturn_CorrespondenceAddress", .RootName = "TaxReturn_CorrespondenceAddress", .Parameters = listParams, .ProcType = Constants.Enums.ProcType.SAVE}

      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return item
      End If

      If WebUID.HasValue Then
        Dim userCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userCacheItem.Success Then
          item.Finalise(strCompositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return item
        End If

        strCompositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        blnHasChangeLog = userCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        ' An empty result means the user's role has no full access to this file type, and the save
        ' is rejected.
        userCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(FileTypeIDs.TaxReturn_CorrespondenceAddress, userCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not userCacheItem.Success Then
          item.Finalise(strCompositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return item
        ElseIf GeneralHelpers.IsEmpty(userCacheItem.Data) Then
          item.Finalise(strCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return item
        End If

        ' An empty result means the user has no row access for this ClientID.
        userCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not userCacheItem.Success Then
          item.Finalise(strCompositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return item
        ElseIf GeneralHelpers.IsEmpty(userCacheItem.Data) Then
          item.Finalise(strCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return item
        End If
      End If

      ' The hourglass is shown only once every permission check has passed.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim clh As New ChangeLogHelper(blnIsUpdate, False, False)

      ' These Last values stay Nothing on an insert, so each field is compared against an empty
      ' earlier value.
      Dim cacheItemLast As CacheItem = Nothing
      Dim ParentIDLast As Integer? = Nothing
      Dim TaxReturnFullNameLast As String = Nothing
      Dim TaxReturnIDLast As Integer? = Nothing
      Dim CorrespondenceAddressYNAnswerIDLast As Integer? = Nothing
      Dim CorrespondenceTownLast As String = Nothing
      Dim CorrespondenceCountryIDLast As Integer? = Nothing
      Dim CorrespondenceCountyLast As String = Nothing
      Dim CorrespondenceUSStateIDLast As Integer? = Nothing
      Dim CorrespondencePostCodeLast As String = Nothing
      Dim CorrespondenceApartmentNoLast As String = Nothing
      Dim CorrespondenceStreetAddressLast As String = Nothing

      If blnHasChangeLog Then
        If blnIsUpdate Then

          ' Earlier values come from the data layer's Get, which may serve them from its cache.
          cacheItemLast = RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.Get(TaxReturnID, WebUID)
          If Not cacheItemLast.Success Then
            item.Finalise(Nothing, Nothing, cacheItemLast.ExtendedErrorMessage, Nothing, Nothing, False)
            Return item
          End If

          ' If no earlier row exists, the Last values stay Nothing.
          If GeneralHelpers.IsNotEmpty(cacheItemLast.Data) Then
            TaxReturnIDLast = cacheItemLast.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
            CorrespondenceAddressYNAnswerIDLast = cacheItemLast.Data.Rows(0).Field(Of Integer?)(Fields.CORRESPONDENCEADDRESSYNANSWERID)
            CorrespondenceTownLast = cacheItemLast.Data.Rows(0).Field(Of String)(Fields.CORRESPONDENCETOWN)
            CorrespondenceCountryIDLast = cacheItemLast.Data.Rows(0).Field(Of Integer?)(Fields.CORRESPONDENCECOUNTRYID)
            CorrespondenceCountyLast = cacheItemLast.Data.Rows(0).Field(Of String)(Fields.CORRESPONDENCECOUNTY)
            CorrespondenceUSStateIDLast = cacheItemLast.Data.Rows(0).Field(Of Integer?)(Fields.CORRESPONDENCEUSSTATEID)
            CorrespondencePostCodeLast = cacheItemLast.Data.Rows(0).Field(Of String)(Fields.CORRESPONDENCEPOSTCODE)
            CorrespondenceApartmentNoLast = cacheItemLast.Data.Rows(0).Field(Of String)(Fields.CORRESPONDENCEAPARTMENTNO)
            CorrespondenceStreetAddressLast = cacheItemLast.Data.Rows(0).Field(Of String)(Fields.CORRESPONDENCESTREETADDRESS)
          End If
        End If

        clh.Compare("TaxReturnID", TaxReturnID, TaxReturnIDLast, Nothing, Nothing, False)
        ' IDs are turned into display names for the change text; a missing ID or a lookup with no
        ' row gives Nothing through SafeRows and the null-conditional call.
        clh.Compare("IRS Correspondence?", CorrespondenceAddressYNAnswerID, CorrespondenceAddressYNAnswerIDLast, If(Not CorrespondenceAddressYNAnswerID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CorrespondenceAddressYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(Not CorrespondenceAddressYNAnswerIDLast.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CorrespondenceAddressYNAnswerIDLast, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
        clh.Compare("Town / City", CorrespondenceTown, CorrespondenceTownLast, Nothing, Nothing, False)
        clh.Compare("Country", CorrespondenceCountryID, CorrespondenceCountryIDLast, If(Not CorrespondenceCountryID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CorrespondenceCountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), If(Not CorrespondenceCountryIDLast.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CorrespondenceCountryIDLast, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), False)
        clh.Compare("County", CorrespondenceCounty, CorrespondenceCountyLast, Nothing, Nothing, False)
        clh.Compare("US State", CorrespondenceUSStateID, CorrespondenceUSStateIDLast, If(Not CorrespondenceUSStateID.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.USState.Get(CorrespondenceUSStateID, False, WebUID).Data, 0)?.Field(Of String)(USState.Fields.USSTATENAME)), If(Not CorrespondenceUSStateIDLast.HasValue, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.USState.Get(CorrespondenceUSStateIDLast, False, WebUID).Data, 0)?.Field(Of String)(USState.Fields.USSTATENAME)), False)
        clh.Compare("Post / Zip Code", CorrespondencePostCode, CorrespondencePostCodeLast, Nothing, Nothing, False)
        clh.Compare("Apartment No", CorrespondenceApartmentNo, CorrespondenceApartmentNoLast, Nothing, Nothing, False)
        clh.Compare("Street Address", CorrespondenceStreetAddress, CorrespondenceStreetAddressLast, Nothing, Nothing, False)
      End If

      Dim cxn As New Connection
      Dim cmd As SqlCommand, crc As Long = DateTime.Now.Ticks

      Try
        If Not cxn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cxn.ConnectionError)
        ' The timeout comes from the save procedure's settings, not the read procedure's.
        cmd = New SqlCommand With {.Connection = cxn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_CorrespondenceAddress), .CommandText = item.ProcName}
        cmd.Parameters.AddRange(listParams.ToArray)

        cmd.ExecuteNonQuery()
        ' Checking for DBNull first ensures ReturnValue holds a value; the thrown exception is
        ' finalised by the general Catch.
        If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

        item.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)

        ' The shared web cache expiry is recorded only when not running as web.
        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_CorrespondenceAddress)
        item.Finalise(strCompositeUserName, crc, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        item.Finalise(strCompositeUserName, crc, Nothing, Nothing, ex, False)

      Catch ex As Exception
        item.Finalise(strCompositeUserName, crc, Nothing, ex, Nothing, False)

      Finally
        ' Related caches are expired in Finally, so this runs after both successful and failed
        ' saves.
        CacheExpiry.ExpireSaveRelatedCache()
        ' A change log entry is written only for a successful save that changed something; the row
        ' is read again to get the full name stored after the save.
        If (blnHasChangeLog AndAlso item.Success AndAlso clh.HasChanges) Then
          Dim cacheItemNew As CacheItem = RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.Get(item.ReturnValue, WebUID)
          RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(blnIsUpdate, ChangeLogChangeTypeIDs.Update, ChangeLogChangeTypeIDs.Insert), clh.ChangeText, item.ReturnValue, GeneralHelpers.SafeRows(cacheItemNew.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ParentIDLast, TaxReturnFullNameLast, Constants.Enums.DBChangeLogKey.TaxReturn_CorrespondenceAddress, WebUID, Nothing, Nothing)
        End If
        ' The connection is closed and released after the change log step, whatever the outcome.
        cxn?.CloseConn()
        cxn.Dispose()
      End Try

      Return item

    Finally
      ' Runs on every exit from Save, including the early permission returns.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try
  End Function


End Class
End Namespace
