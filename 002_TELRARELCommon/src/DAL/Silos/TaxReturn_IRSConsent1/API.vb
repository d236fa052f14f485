' Reads and writes the TaxReturn_IRSConsent1 data through stored procedures. Get first drops
' expired entries from a cache held in this instance, then reuses the newest entry with the same
' TaxReturnID or fills a new one from usp_GetTaxReturn_IRSConsent1 and caps its row count. The
' result is returned through ApplyLinq for the caller's WebUID. Save checks the user, role and row
' security, writes through usp_SaveTaxReturn_IRSConsent1 and reads back the new ID from an output
' parameter. When change logging is on, Save calls Get before and after the write to build and
' label the change-log entry.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_IRSConsent1
  Public Class API

    ''' <summary>
    ''' Supplies the server, database and login for every connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Cache shared by every Get call on this instance. A BlockingCollection allows concurrent take
    ''' and add. Entries are added only after a successful database fill.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturn_IRSConsent1"

    ''' <summary>
    ''' Returns true only when exactly one cached item has this ID; no match or a duplicate ID both
    ''' give false.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

#Region " FRAMEWORK DEFINED PROPERTIES, SAVES & DELETES "

    ''' <summary>
    ''' Omitting TaxReturnID matches only cache entries whose own TaxReturnID is also empty, as
    ''' judged by ExactMatch.
    ''' </summary>
    Public Overloads Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim currentItem As New CacheItem(TaxReturnID)

      currentItem.ProcName = "usp_GetTaxReturn_IRSConsent1"
      currentItem.RootName = "TaxReturn_IRSConsent1"
      currentItem.RootDisplayName = "TDO"

      Dim WebUser As String = Nothing

      ' The same lookup ID supplies the query timeout, cache lifetime and row cap for this silo.
      Const defaultLookupDataID As Integer = 19252

      Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try


        ' With row security on, a call without a WebUID is finalised at once and returns no data.
        If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
          currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return currentItem
        End If

        ' Resolves the composite user name that is passed to every later Finalise. If the user
        ' lookup fails, its error is returned and the cache is not touched.
        If WebUID.HasValue Then
          Dim userCI As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If userCI.Success = False Then
            currentItem.Finalise(WebUser, Nothing, userCI.ExtendedErrorMessage, Nothing, Nothing, False)
            Return currentItem
          Else
            WebUser = userCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If


        'Try to find a valid prior version in the cache... start by expiring everything
        For n = 1 To CacheItemList.Count
          ' Each item present when the loop starts is taken once and put back only if it has not
          ' yet expired, so expired entries drop out of the cache here.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' Newest expiry first, so the first entry with a matching TaxReturnID is the freshest.
        ' Capped and uncapped entries are both matched only on TaxReturnID.
        For Each item As CacheItem In (From cacheItems In CacheItemList Order By cacheItems.ExpiryDateTime Descending)

          If item.IsMaxRows Then
            If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              currentItem = item
              Exit For
            Else
              Continue For
            End If
          Else
            If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              currentItem = item
              Exit For
            End If
          End If

        Next

        'Dont have a valid cache, so get the data from the database
        If currentItem.MasterData Is Nothing Then

          ' Ticks give the new entry a distinct CacheItemID that CacheExists can look up.
          currentItem.CacheItemID = DateTime.Now.Ticks
          currentItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(defaultLookupDataID)
          currentItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(defaultLookupDataID)
          ' MaxRows bounds how many rows are kept for this entry.
          currentItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(defaultLookupDataID)

          Dim DBConn As New Framework.Connection
          Dim SQLCmd As SqlClient.SqlCommand
          Dim SQLAdapter As New SqlClient.SqlDataAdapter
          Dim returnTable As New DataTable

          Dim executionTicks As Long = DateTime.Now.Ticks

          ' Keeps the parameters used on the item so they travel with it and its results.
          currentItem.Parameters = currentItem.SQLParameters

          Try

            ' The hook is optional; the null-conditional call skips it when no handler is set.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open throws the connection error, which the general catch below records on
            ' the item.
            If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(DBConn.ConnectionError)
            Else
              SQLCmd = New SqlClient.SqlCommand With {
                .Connection = DBConn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = currentItem.QueryTimeout,
                .CommandText = currentItem.ProcName
              }

              SQLCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray())
            End If

            SQLAdapter.SelectCommand = SQLCmd
            returnTable.BeginLoadData()
            SQLAdapter.Fill(returnTable)
            returnTable.EndLoadData()


            Dim rowCount As Integer = returnTable.Rows.Count
            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes true and only
            ' the first 500 rows are kept.
            If rowCount > currentItem.MaxRows Then
              currentItem.IsMaxRows = True
              returnTable = returnTable.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable
            End If

            currentItem.MasterData = returnTable
            ' Cached before Finalise, so later calls with the same TaxReturnID reuse this data
            ' until it expires.
            CacheItemList.Add(currentItem)
            currentItem.Finalise(WebUser, executionTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors go to different Finalise arguments.
            currentItem.Finalise(WebUser, executionTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            currentItem.Finalise(WebUser, executionTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs on success and on failure, so the connection and adapter are released either
            ' way.
            If DBConn IsNot Nothing Then
              DBConn.CloseConn()
            End If
            DBConn.Dispose()
            SQLAdapter.Dispose()
          End Try

          ' A failed fetch is returned as it is, without ApplyLinq.
          If currentItem.Success = False Then
            Return currentItem
          End If

        End If

        ' Cache hits also raise the max-rows handler when the reused entry was capped.
        If currentItem.IsMaxRows Then
          Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)
        End If

        ' Callers receive what ApplyLinq produces for their WebUID, not the cached item itself.
        Return currentItem.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit, including the early returns above.
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' ReturnValue of the result is the TaxReturnID sent back by the procedure. For a new record it
    ''' comes from the output parameter.
    ''' </summary>
    Public Overloads Function [Save](TaxReturnID As Integer?, _
		IRSConsent1FirstName As String, _
		IRSConsent1LastName As String, _
		IRSConsent1YNAnswerID As Integer?, _
			WebUID As Integer?, _
			Optional ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim SQLParameters As New List(Of SqlClient.SqlParameter)

      Dim WebUser As String = Nothing

      ' A supplied TaxReturnID marks an update; this picks the change-log action code and the
      ' ChangeLogHelper mode.
      Dim isExistingRecord As Boolean = TaxReturnID.HasValue
      ' Starts from the global setting and is replaced by the user's own flag when a WebUID is
      ' given.
      Dim hasChangeLog As Boolean = Helpers.RENNONOR.HasChangeLog

      Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' InputOutput lets the procedure return the ID that is read back after ExecuteNonQuery.
        SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))

        SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IRSConsent1FirstName", SqlDbType.VarChar, ParameterDirection.Input, IRSConsent1FirstName))
        SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IRSConsent1LastName", SqlDbType.VarChar, ParameterDirection.Input, IRSConsent1LastName))
        SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IRSConsent1YNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSConsent1YNAnswerID))

        SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim procResult As New Framework.ProcResult() With {
          .ProcName = "usp_SaveTaxReturn_IRSConsent1",
          .RootName = "TaxReturn_IRSConsent1",
          .Parameters = SQLParameters,
          .ProcType = DAL.Constants.Enums.ProcType.SAVE
        }

        ' Same rule as Get: with row security on, a save without a WebUID is finalised without
        ' writing.
        If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If

        If WebUID.HasValue Then
          'we have a Web UID so get the web user, and check for changelog, and whether or not this user has role security permissions to write to this object
          Dim userRS As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If userRS.Success = False Then
            procResult.Finalise(WebUser, Nothing, userRS.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          Else
            WebUser = userRS.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            hasChangeLog = userRS.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
          End If

          'user and change log is good.... first check role security
          Dim userRole As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userRS.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          ' The role check uses the user's role ID. An empty result means no write permission, and
          ' the save stops before any database write.
          If userRole.Success = False Then
            procResult.Finalise(WebUser, Nothing, userRole.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          Else

            If GeneralHelpers.IsEmpty(userRole.Data) Then
              procResult.Finalise(WebUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
              Return procResult
            End If

          End If

          'Then check row security
          Dim userRowSecurity As Framework.CacheItem = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          ' Row security is checked for the given ClientID. An empty result rejects the save.
          If userRowSecurity.Success = False Then
            procResult.Finalise(WebUser, Nothing, userRowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          Else
            If GeneralHelpers.IsEmpty(userRowSecurity.Data) Then
              procResult.Finalise(WebUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
              Return procResult
            End If
          End If

        End If

        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        ' The helper gathers field differences into ChangeText and reports HasChanges after the
        ' saves below.
        Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(isExistingRecord, False, False)

        Dim oldItem As CacheItem = Nothing

        ' These stay Nothing and are passed as-is to ChangeLog.Save.
        Dim relatedKeyID As Integer? = Nothing
        Dim relatedKeyDisplay As String = Nothing

        Dim oldTaxReturnID As Integer? = Nothing
        Dim oldIRSConsent1FirstName As String = Nothing
        Dim oldIRSConsent1LastName As String = Nothing
        Dim oldIRSConsent1YNAnswerID As Integer? = Nothing

        ' The prior values are read before the write so the comparison reflects the state before
        ' the change.
        If hasChangeLog Then

          'get the current record in the database
          If isExistingRecord Then
            ' This read goes through Get, so it can be served from the cache of earlier reads.
            oldItem = Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.Get(TaxReturnID, WebUID)

            If oldItem.Success = False Then
              procResult.Finalise(Nothing, Nothing, oldItem.ExtendedErrorMessage, Nothing, Nothing, False)
              Return procResult
            End If

            ' If no current row is found, the old values stay Nothing and each field compares
            ' against Nothing.
            If GeneralHelpers.IsNotEmpty(oldItem.Data) Then
              oldTaxReturnID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              oldIRSConsent1FirstName = oldItem.Data.Rows(0).Field(Of String)(Fields.IRSCONSENT1FIRSTNAME)
              oldIRSConsent1LastName = oldItem.Data.Rows(0).Field(Of String)(Fields.IRSCONSENT1LASTNAME)
              oldIRSConsent1YNAnswerID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.IRSCONSENT1YNANSWERID)
            End If
          End If

          ' The first argument is the label that appears in the change text.
          changeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
          changeLogHelper.Compare(Of String)("First Name", IRSConsent1FirstName, oldIRSConsent1FirstName, Nothing, Nothing, False)
          changeLogHelper.Compare(Of String)("Last Name", IRSConsent1LastName, oldIRSConsent1LastName, Nothing, Nothing, False)

          'Complex objects like YN
          changeLogHelper.Compare(Of Integer?)("Consent", IRSConsent1YNAnswerID, oldIRSConsent1YNAnswerID, If(IRSConsent1YNAnswerID.HasValue, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, IRSConsent1YNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldIRSConsent1YNAnswerID.HasValue, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, oldIRSConsent1YNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

        End If

        Dim DBConn As New Framework.Connection

        Dim executionTicks As Long = DateTime.Now.Ticks

        Try


          ' A failed open throws, and the general catch records it as a failed result.
          If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(DBConn.ConnectionError)
          End If

          ' The timeout comes from the save procedure's own lookup entry, not from the one used by
          ' Get.
          Dim SQLCmd As New SqlClient.SqlCommand With {
          .Connection = DBConn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRSConsent1),
          .CommandText = procResult.ProcName
          }

          SQLCmd.Parameters.AddRange(SQLParameters.ToArray())

          SQLCmd.ExecuteNonQuery()

          ' A null output ID is treated as a failure and recorded through the general catch.
          If SQLCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnID")
          Else
            procResult.ReturnValue = CType(SQLCmd.Parameters("@TaxReturnID").Value, Integer?)
          End If

          ' Only non-web callers record a cache-expiry entry for this procedure.
          If Helpers.RENNONOR.IsWeb = False Then
            Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_IRSConsent1)
          End If

          procResult.Finalise(WebUser, executionTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException
          procResult.Finalise(WebUser, executionTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          procResult.Finalise(WebUser, executionTicks, Nothing, ex, Nothing, False)
        Finally

          ' Runs on success and on failure, so related cache is expired even when the write
          ' failed.
          CacheExpiry.ExpireSaveRelatedCache()

          If hasChangeLog Then

            ' A log entry is written only for a successful save that changed something. The record
            ' is read again to obtain TAXRETURNFULLNAME as the display text, and the action code
            ' is 2 for an update and 1 for a new record.
            If procResult.Success AndAlso changeLogHelper.HasChanges Then
              'save the changelog record here
              Dim newItem As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.Get(procResult.ReturnValue, WebUID)
              Helpers.RENNONOR.DataLayer.ChangeLog.Save(
                Nothing,
                If(isExistingRecord, 2, 1),
                changeLogHelper.ChangeText,
                procResult.ReturnValue,
                GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                relatedKeyID,
                relatedKeyDisplay,
                Constants.Enums.DBChangeLogKey.TaxReturn_IRSConsent1,
                WebUID,
                Nothing,
                Nothing
              )
            End If

          End If

          ' The connection is closed after the change-log work that shares this Finally block.
          If DBConn IsNot Nothing Then
            DBConn.CloseConn()
          End If
          DBConn.Dispose()
        End Try

        Return procResult

      Finally
        ' The hourglass is hidden on every exit, including the early security returns.
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class
End Namespace
