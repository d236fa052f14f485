' Reads and saves IP PIN answers for a tax return through stored procedures, keeping read results
' in an in-memory cache held by each API instance. Get checks row security and the user, drops
' expired cache entries, reuses a cached item matching the tax return ID or runs the read
' procedure and caches the full table, then returns a per-user filtered copy via ApplyLinq. Save
' checks role and row permissions and captures old values when the change log is on. It runs the
' save procedure, which returns the tax return ID, then expires related caches and logs changes
' from a re-read record.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_IPPIN
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Concurrent collection of cached read results; each item's table holds the unfiltered
    ''' procedure rows.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_IPPIN"

#Region "CacheExists"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

  
#Region "New"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Get"

    ''' <summary>
    ''' Returns a new item on each call, filtered from either a cached item or freshly read data;
    ''' database errors come back as an unsuccessful item rather than an exception.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim resp As New CacheItem(TaxReturnID)
      resp.ProcName = "usp_GetTaxReturn_IPPIN"
      resp.RootName = "TaxReturn_IPPIN"
      resp.RootDisplayName = "IP PIN"

      Dim userName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

#Region "Get User Details, check if the user has full access"

        ' Under row security, a call without a WebUID returns before any user lookup or query,
        ' finalised with the last flag set to True.
        If RENNONOR.IsRowSecurity Then
          If Not WebUID.HasValue Then
            resp.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            return resp
          End If
        End If

        If WebUID.HasValue Then
          Dim webUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not webUser.Success Then
            resp.Finalise(Nothing, Nothing, webUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return resp
          Else
            ' Rows(0) relies on a successful user lookup returning at least one row.
            userName = webUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

#End Region

        ' Purges expired entries. The count is read once, and each pass takes one item and re-adds
        ' it only if its expiry is still in the future, so expired items are dropped from the
        ' collection.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

#Region "Attempt to find a match on the cache"

    'Attempt to find a match on the cache
    For Each cachedItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
      ' Items are walked latest expiry first, so the most recently cached match wins; both
      ' branches match on TaxReturnID alone.
      If cachedItem.IsMaxRows Then
        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, resp.TaxReturnID) Then
          resp = cachedItem
          Exit For
        End If
      Else
        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, resp.TaxReturnID) Then
          resp = cachedItem
          Exit For
        End If
      End If
    Next

#End Region

#Region "If there is no Cache match"

    ' MasterData still being Nothing means no cached item was adopted, since items are only added
    ' to the cache after their table is set.
    If resp.MasterData Is Nothing Then

      ' The current time in ticks becomes the item's ID, the value CacheExists searches for.
      resp.CacheItemID = Date.Now.Ticks
      resp.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_IPPIN)
      resp.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_IPPIN)
      resp.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_IPPIN)

      Dim sqlConn As New Framework.Connection
      Dim sqlCmd As SqlCommand
      Dim sqlDA As New SqlDataAdapter
      Dim table As New DataTable
      Dim start As Long = DateTime.Now.Ticks

      resp.Parameters = resp.SQLParameters

      Try

        RENNONOR.ShowDALHourGlass?.Invoke()
        If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(sqlConn.ConnectionError)
        End If
        sqlCmd = New SqlCommand With {
          .Connection = sqlConn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = resp.QueryTimeout,
          .CommandText = resp.ProcName
        }
        sqlCmd.Parameters.AddRange(resp.SQLParameters.ToArray)
        Dim rowCount As Integer
        sqlDA.SelectCommand = sqlCmd
        table.BeginLoadData()
        sqlDA.Fill(table)
        table.EndLoadData()
        rowCount = table.Rows.Count
        ' Caps the table at MaxRows: with MaxRows 500 and 620 rows read, the first 500 are kept
        ' and IsMaxRows is set. A MaxRows of Nothing makes the comparison Nothing, which If treats
        ' as False, so nothing is cut.
        If rowCount > resp.MaxRows Then
          resp.IsMaxRows = True
          table = table.AsEnumerable.Take(resp.MaxRows.Value).CopyToDataTable
        End If
        resp.MasterData = table
        ' The cached table is the unfiltered result; per-user filtering happens later in ApplyLinq
        ' on a copy, so one cache entry serves every user.
        CacheItemList.Add(resp)

        resp.Finalise(userName, start, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ' SqlException and other errors fill different Finalise arguments, so the item reports
        ' failure instead of throwing.
        resp.Finalise(userName, start, Nothing, Nothing, ex, False)
      Catch ex As Exception
        resp.Finalise(userName, start, Nothing, ex, Nothing, False)
      Finally
        If sqlConn IsNot Nothing Then sqlConn.CloseConn()
        sqlConn.Dispose()
        sqlDA.Dispose
      End Try

      ' A failed read was never added to the cache, since Add follows the fill; it returns here
      ' without the max-rows callback or ApplyLinq.
      If Not resp.Success Then Return resp

    End If

#End Region

    ' Also fires for a cached item that was truncated when it was first read.
    If resp.IsMaxRows Then
      RENNONOR.HandleDALIsMaxRows?.Invoke(resp)
    End If

      ' ApplyLinq builds a new item with its own table, so callers never receive the cached
      ' DataTable.
      resp = resp.ApplyLinq(WebUID)

      Return resp

    Finally
      ' Runs on every exit, including the early returns, while the show callback is only invoked
      ' when the database is queried.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' Treats the call as an edit when TaxReturnID has a value and as a new record otherwise;
        ''' ClientID is not sent to the procedure and serves only the row-security check.
        ''' </summary>
        Public Function [Save](ByVal TaxReturnID As Integer?, IPPINYNAnswerID As Integer?, IPPIN As String, SpouseIPPINYNAnswerID As Integer?, SpouseIPPIN As String, Optional ByVal WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim sqlParams As List(Of SqlParameter) = New List(Of SqlParameter)
      Dim changeUserName As String = Nothing
      Dim isEdit As Boolean = TaxReturnID.HasValue
      ' Starts from the global setting; a call with a WebUID replaces it with that user's
      ' HASCHANGELOG flag.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = DateTime.Now

      Try

      ' InputOutput so the procedure can hand back the saved record's ID, read after execution.
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IPPINYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IPPINYNAnswerID))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IPPIN", SqlDbType.VarChar, ParameterDirection.Input, IPPIN))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("SpouseIPPINYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SpouseIPPINYNAnswerID))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("SpouseIPPIN", SqlDbType.VarChar, ParameterDirection.Input, SpouseIPPIN))
      sqlParams.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim result As New Framework.ProcResult With {
          .ProcName = "usp_SaveTaxReturn_IPPIN",
          .RootName = "TaxReturn_IPPIN",
          .Parameters = sqlParams,
          .ProcType = DAL.Constants.Enums.ProcType.SAVE
        }

        If RENNONOR.IsRowSecurity Then
          If Not WebUID.HasValue Then
            result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            return result
          End If
        End If

        If WebUID.HasValue Then
          Dim webUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not webUser.Success Then
            result.Finalise(changeUserName, Nothing, webUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          Else
            changeUserName = webUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            hasChangeLog = webUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

            ' An empty full-access result for the user's USERROLEID ends the save with a role
            ' permission message.
            Dim result_EditScreen As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

            If Not result_EditScreen.Success Then
              result.Finalise(changeUserName, Nothing, result_EditScreen.ExtendedErrorMessage, Nothing, Nothing, False)
              return result
            Else
              If GeneralHelpers.IsEmpty(result_EditScreen.Data) Then
                result.Finalise(changeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                return result
              End If
            End If

            ' Row security is checked against the given ClientID; an empty result refuses the
            ' edit.
            Dim result_ClientID As Framework.CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

            If Not result_ClientID.Success Then
              result.Finalise(changeUserName, Nothing, result_ClientID.ExtendedErrorMessage, Nothing, Nothing, False)
              return result
            Else
              If GeneralHelpers.IsEmpty(result_ClientID.Data) Then
                result.Finalise(changeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                return result
              End If
            End If

          End If
        End If

        ' Shown only after all permission checks, yet the outer Finally hides it on those earlier
        ' returns too.
        RENNONOR.ShowDALHourGlass?.Invoke()

#Region "Build the change log helper"

        Dim changeLogHelper As New Helpers.ChangeLogHelper(isEdit, False, False)

#End Region

#Region "Get the old TaxReturn_IPPIN record"

        Dim result_get As CacheItem
        Dim old_TaxReturnID As Integer?
        Dim old_IPPINYNAnswerID As Integer?

        'perfoming fetch if in edit mode and hasChangeLog
        Dim old_TaxReturnType As Integer?
        Dim old_TaxReturnFullName As String = Nothing

    Dim old_IPPIN As String = Nothing

    Dim old_SpouseIPPINYNAnswerID As Integer?
    Dim old_SpouseIPPIN As String = Nothing

        ' Old values are fetched only for edits. For a new record, or an empty read, they stay
        ' Nothing, so each Compare sees the supplied values against Nothing.
        If hasChangeLog Then

          If isEdit Then
            result_get = RENNONOR.DataLayer.TaxReturn_IPPIN.Get(TaxReturnID, WebUID)
            If Not result_get.Success Then
              result.Finalise(Nothing, Nothing, result_get.ExtendedErrorMessage, Nothing, Nothing, False)
              return result
            End If
            If GeneralHelpers.IsNotEmpty(result_get.Data) Then
              old_TaxReturnID = result_get.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              old_IPPINYNAnswerID = result_get.Data.Rows(0).Field(Of Integer?)(Fields.IPPINYNANSWERID)
              old_IPPIN = result_get.Data.Rows(0).Field(Of String)(Fields.IPPIN)
              old_SpouseIPPINYNAnswerID = result_get.Data.Rows(0).Field(Of Integer?)(Fields.SPOUSEIPPINYNANSWERID)
              old_SpouseIPPIN = result_get.Data.Rows(0).Field(Of String)(Fields.SPOUSEIPPIN)
            End If
          End If

          changeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, old_TaxReturnID, Nothing, Nothing, False)
          ' Answer names for both the new and the old ID are looked up only when each ID has a
          ' value; SafeRows with ?. yields Nothing when no row comes back.
          changeLogHelper.Compare(Of Integer?)("Receive IP PIN?", IPPINYNAnswerID, old_IPPINYNAnswerID, If(IPPINYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, IPPINYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_IPPINYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, old_IPPINYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
      changeLogHelper.Compare(Of String)("IP PIN", IPPIN, old_IPPIN, Nothing, Nothing, False)
          changeLogHelper.Compare(Of Integer?)("Spouse Receive IP PIN?", SpouseIPPINYNAnswerID, old_SpouseIPPINYNAnswerID, If(SpouseIPPINYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SpouseIPPINYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(old_SpouseIPPINYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, old_SpouseIPPINYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          changeLogHelper.Compare(Of String)("Spouse IP PIN", SpouseIPPIN, old_SpouseIPPIN, Nothing, Nothing, False)
        End If

#End Region

        Dim sqlConn As New Framework.Connection
        Dim sqlCmd As SqlCommand
        Dim start As Long = DateTime.Now.Ticks

        Try

          If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(sqlConn.ConnectionError)
          End If

          sqlCmd = New SqlCommand With {
            .Connection = sqlConn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_IPPIN),
            .CommandText = result.ProcName
          }

          sqlCmd.Parameters.AddRange(sqlParams.ToArray)

          sqlCmd.ExecuteNonQuery()

          ' A DBNull output ID is treated as failure by throwing into the general catch below.
          If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

          result.ReturnValue = CType(sqlCmd.Parameters("@TaxReturnID").Value, Integer?)

          ' Only non-web callers save the DBWebCacheExpiry entry for this procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_IPPIN)
          End If

          result.Finalise(changeUserName, start, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
          result.Finalise(changeUserName, start, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(changeUserName, start, Nothing, ex, Nothing, False)
        Finally

          ' In Finally, so related caches expire even when the save fails.
          CacheExpiry.ExpireSaveRelatedCache()

          If hasChangeLog Then
            If result.Success Then
              If changeLogHelper.HasChanges Then

#Region "Get the new record"

                ' Runs only on success with detected changes; the record is re-read by the
                ' returned ID to supply TAXRETURNTYPEFULLNAME, and 2 marks an edit while 1 marks a
                ' new record.
                Dim new_taxReturn_IPPIN As CacheItem = RENNONOR.DataLayer.TaxReturn_IPPIN.Get(result.ReturnValue, WebUID)
                RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEdit, 2, 1), changeLogHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(new_taxReturn_IPPIN.Data, 0)?.Field(Of String)(Fields.TAXRETURNTYPEFULLNAME), old_TaxReturnType, old_TaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxReturn_IPPIN, WebUID, Nothing, Nothing)
#End Region

              End If
            End If
          End If

          ' The connection is closed and disposed whether or not the save or the change log
          ' succeeded.
          If sqlConn IsNot Nothing Then sqlConn.CloseConn()
          sqlConn.Dispose()

        End Try

        Return result

      Finally
        ' Runs on every exit from Save, including permission failures returned before the show
        ' callback.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class
End Namespace
