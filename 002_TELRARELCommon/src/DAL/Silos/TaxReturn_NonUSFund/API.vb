Imports System.Resources
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Attributes
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Interfaces
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlDbType
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Constants.Enums.ForeignKeyType
Imports TELRAREL.Common.DAL.Constants.Enums.DataEncryption

Namespace DAL.Silos.TaxReturn_NonUSFund

  ''' <summary>
  ''' Data access for the TaxReturn_NonUSFund silo. Reads go through a per-instance cache of
  ''' CacheItem objects, and saves write through usp_SaveTaxReturn_NonUSFund.
  ''' </summary>
  Public Class API

#Region "Initialisation"

    ''' <summary>
    ''' DB Credentials
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread Safe List of cached items
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturn_NonUSFund"

    ''' <summary>
    ''' This determines if a cache item exists for a given CacheItemID
    ''' </summary>
    ''' <param name="id">CacheItemID</param>
    ''' <returns>Boolean</returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID, so both a missing ID and a
        ' duplicated ID give False.
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Get"

    ''' <summary>
    ''' Returns a cached item matching TaxReturnID, or runs the proc and caches the new result. Only
    ''' a successful result is passed through ApplyLinq for WebUID; early failures return
    ''' unfiltered.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim result = New CacheItem(TaxReturnID) With {
        .ProcName = "usp_GetTaxReturn_NonUSFund",
        .RootName = "TaxReturn_NonUSFund",
        .RootDisplayName = "TDO"
      }

      Dim sOwner As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' If row-security for web, security must be passed in
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' Returns before any cache lookup or query. The Finally below still runs, so
          ' HideDALHourGlass is invoked even though it was never shown.
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        ' Get User Full Name
        If WebUID.HasValue Then
          Dim ur As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not ur.Success Then
            result.Finalise(sOwner, Nothing, ur.ExtendedErrorMessage, Nothing, Nothing)
            Return result
          End If
          ' After a successful user lookup the first row is read without a row-count check.
          sOwner = ur.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' dump expired items
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Is the data already cached?
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' Both branches match on TaxReturnID alone, so a truncated (IsMaxRows) item is reused
          ' like a complete one. Because of the sort, the match that expires last wins.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              result = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              result = item
              Exit For
            End If
          End If
        Next

        ' if cache not found
        If result.MasterData Is Nothing Then

          ' set core result properties
          result.CacheItemID = Date.Now.Ticks

          ' Timeout, expiry minutes and row limit are all looked up with the same key, 16898.
          result.QueryTimeout =
            RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSFund)
          result.CacheExpiryMins =
            RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSFund)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSFund)

          ' Other local variables
          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim tbl As New DataTable
          Dim clockStart As Long = Date.Now.Ticks

          ' Pass in parameters
          result.Parameters = result.SQLParameters

          Try

            ' ShowHourGlass
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Open DB Connnection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            ' Set up command object
            cmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = result.QueryTimeout,
                .CommandText = result.ProcName
              }

            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

            ' assign command object to data adapter
            da.SelectCommand = cmd

            ' Fill Table
            tbl.BeginLoadData()
            da.Fill(tbl)
            tbl.EndLoadData()

            ' detect if the number of rows is at maximum value allowed
            Dim rc As Integer = tbl.Rows.Count

            ' Only a count above MaxRows is flagged. For example, with MaxRows 500, 501 rows are
            ' cut to 500 and flagged, while exactly 500 rows are not flagged. If MaxRows is 0,
            ' Take yields nothing, CopyToDataTable throws, and the general Catch records a
            ' failure.
            If (rc > result.MaxRows) = True Then
              result.IsMaxRows = True
              tbl = tbl.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If


            result.MasterData = tbl
            ' Only a successful fill reaches this line, so failed queries are never cached.
            CacheItemList.Add(result)

            result.Finalise(sOwner, clockStart)


          Catch ex As SqlException
            ' SqlException must be caught before Exception because it derives from it. Each kind
            ' is passed to Finalise in a different argument slot.
            result.Finalise(sOwner, clockStart, , , ex)
          Catch ex As Exception
            result.Finalise(sOwner, clockStart, , ex)
          Finally

            ' Ensure db connection closed
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            ' Tidy Up
            conn.Dispose()
            da.Dispose()

          End Try

          ' check for success
          If Not result.Success Then
            ' A failure skips both the max-rows notification and the row filtering.
            Return result
          End If

        End If

        ' raise max-rows notification
        If result.IsMaxRows Then
          ' This fires on every call that returns a truncated item, including cache hits, not just
          ' when the query runs.
          RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If

        ' apply Linq
        Return result.ApplyLinq(WebUID)

      Finally

        ' Ensure Hour Glass is hidden
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' A TaxReturnID of Nothing means a new record. The InOut TaxReturnID parameter carries back
    ''' the ID the proc saved. ClientID is used only for the row-security check.
    ''' </summary>
    Public Function Save(TaxReturnID As Integer?, NonUSFundYNAnswerID As Integer?, NonUSFundNotes As String, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

      ' result-set
      Dim result As ProcResult

      ' store params in a list object so entire list can be passed into proc
      Dim params As New List(Of SqlParameter)

      ' sets owner value, used later in change log
      Dim sOwner As String = Nothing

      ' flags if new data record or existing data-record
      Dim bIsDataRecord As Boolean = TaxReturnID.HasValue

      ' Determines if changelog needs to calculate changes (and this needs to be setup after the next block because WebUID affects this value)
      Dim bLogChanges = RENNONOR.HasChangeLog

      ' update the app's last activity date/time
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' add the parameters which will go to the stored proc, with input values
        params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        params.Add(ParameterHelper.CreateParameter("NonUSFundYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSFundYNAnswerID))
        params.Add(ParameterHelper.CreateParameter("NonUSFundNotes", SqlDbType.VarChar, ParameterDirection.Input, NonUSFundNotes))
        params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        ' set-up return values with input values (output values are set from stored proc return in the proc processing itself)
        result = New ProcResult With {
          .ProcName = "usp_SaveTaxReturn_NonUSFund",
          .RootName = "TaxReturn_NonUSFund",
          .Parameters = params,
          .ProcType = ProcType.SAVE
        }

        ' if row-security for web, security must be passed in
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' Returns before the hourglass is shown, but the outer Finally still invokes
          ' HideDALHourGlass.
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        ' if row-security is passed in for web, check that the userid is linked to a persons record
        If WebUID.HasValue Then

          Dim uResp As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not uResp.Success Then
            result.Finalise(sOwner, Nothing, uResp.ExtendedErrorMessage, Nothing, Nothing)
            Return result
          End If
          sOwner = uResp.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' With a WebUID, the user's own change-log setting replaces RENNONOR.HasChangeLog.
          bLogChanges = uResp.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)


          ' check role security (editing not allowed)
          Dim rsResp As CacheItem =
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(
              561, uResp.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

          If Not rsResp.Success Then
            result.Finalise(sOwner, Nothing, rsResp.ExtendedErrorMessage, Nothing, Nothing)
            Return result
          End If

          ' An empty result means the role lacks full access under key 561, and the save is
          ' refused.
          If GeneralHelpers.IsEmpty(rsResp.Data) Then
            result.Finalise(sOwner, Nothing, "The current user does not have role security permission to edit this data",
              Nothing, Nothing)
            Return result
          End If

          ' check row security (editing not allowed)
          Dim rResp As CacheItem =
            RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

          ' ClientID is passed as given, including Nothing.
          If Not rResp.Success Then
            result.Finalise(sOwner, Nothing, rResp.ExtendedErrorMessage, Nothing, Nothing)
            Return result
          End If

          ' An empty result means the user is not linked to this client, and the save is refused.
          If GeneralHelpers.IsEmpty(rResp.Data) Then
            result.Finalise(sOwner, Nothing, "The current user does not have row security permission to edit this data",
              Nothing, Nothing)
            Return result
          End If

        End If

        ' start the hour-glass going (client-side only)
        RENNONOR.ShowDALHourGlass?.Invoke()

        ' SAVE CHANGE LOG (PART 1) - GET CHANGE LOG
        ' ######################
        Dim oCL As New ChangeLogHelper(bIsDataRecord)

        ' SAVE CHANGE LOG (PART 2) - GET OLD VALUES
        ' ########################
        Dim crSelf As CacheItem = Nothing
        Dim oldClientID As Integer? = Nothing
        Dim oldClientFullName As String = Nothing
        Dim oldTaxReturnID As Integer? = Nothing
        Dim oldYesNoID As Integer? = Nothing
        Dim oldNonUSFundNotes As String = Nothing

        If bLogChanges Then

          ' A new record has no old values, so every field is compared against Nothing.
          If bIsDataRecord Then

            ' get old values for this dataobject
            crSelf = RENNONOR.DataLayer.TaxReturn_NonUSFund.Get(TaxReturnID, WebUID)

            ' This Get goes through the cache and the WebUID row filter, so old values come from
            ' whatever it returns.
            If Not crSelf.Success Then
              result.Finalise(Nothing, Nothing, crSelf.ExtendedErrorMessage)
              Return result
            End If

            ' set old values for relatd-objects
            If GeneralHelpers.IsNotEmpty(crSelf.Data) Then
              oldTaxReturnID = crSelf.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
              oldYesNoID = crSelf.Data.Rows(0).Field(Of Integer?)(Fields.NONUSFUNDYNANSWERID)
              oldNonUSFundNotes = crSelf.Data.Rows(0).Field(Of String)(Fields.NONUSFUNDNOTES)
            End If

          End If

          ' Compare Values
          ' ##############

          oCL.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID)
          ' The IDs are compared, and the Yes/No names are looked up only to make the log text
          ' readable. The ?. leaves a name as Nothing when SafeRows yields no row.
          oCL.Compare("Non-US Funds, ETFs, Unit Trusts?", NonUSFundYNAnswerID, oldYesNoID,
            If(NonUSFundYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSFundYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
            If(oldYesNoID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldYesNoID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing))

          oCL.Compare("Fund Notes", NonUSFundNotes, oldNonUSFundNotes)


        End If

        ' make db connection and open it
        Dim conn As New Connection
        Dim clockStart As Long = Date.Now.Ticks

        ' Calls SQL Server Stored Procedure: usp_SaveTaxReturn_NonUSFund

        Try

          ' Open DB Connnection
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' Connection failures go to the general Catch and become a failed result.
            Throw New Exception(conn.ConnectionError)
          End If

          ' create command object
          Dim cmd As SqlCommand =
              New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSFund),
                .CommandText = result.ProcName
              }

          ' pass in all parameters to proc
          cmd.Parameters.AddRange(params.ToArray)

          ' execute command object
          cmd.ExecuteNonQuery()

          ' check for value
          If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            ' The proc must set the output ID. A DBNull is reported as a failure even though
            ' ExecuteNonQuery completed.
            Throw New Exception("No value was returned for TaxReturnID")
          End If

          ' set output value
          result.ReturnValue = cmd.Parameters("@TaxReturnID").Value


          ' On successful save, set DBWebCacheExpiry for this form to now, meaning any future queries to the DB will bypass the IIS cache for this form
          If Not RENNONOR.IsWeb Then
            ' Only the non-web side writes the web cache expiry, keyed by 16908, which is also the
            ' command timeout key.
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSFund)
          End If


          ' finalise result object with success = true
          result.Finalise(sOwner, clockStart)

        Catch ex As SqlException
          ' Same catch order as in Get: SqlException first.
          result.Finalise(sOwner, clockStart, , , ex)
        Catch ex As Exception
          result.Finalise(sOwner, clockStart, , ex)
        Finally

          ' refresh the cache for items related to this object (objects that use this object as their basis) (WE DO THIS IN ANY CASE TO ENSURE REFERENCES TO THIS DATA ARE UPDATED ACROSS THE SYSTEM)
          ' ###################################################################################################################################################################################
          CacheExpiry.ExpireSaveRelatedCache()

          ' SAVE CHANGE LOGS (PART 3) - get new values and save (only possible if save was successful)
          If bLogChanges AndAlso result.Success AndAlso oCL.HasChanges Then

            ' Reads the row by the returned ID to get the display name for the log.
            Dim crSelfAfter As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSFund.Get(result.ReturnValue, WebUID)

            ' The action code is 2 when an existing record was edited and 1 when a new one was
            ' created.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(bIsDataRecord, 2, 1), oCL.ChangeText,
              result.ReturnValue, GeneralHelpers.SafeRows(crSelfAfter.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), oldClientID, oldClientFullName,
              Constants.Enums.DBChangeLogKey.TaxReturn_NonUSFund, WebUID)

          End If

          ' ensure db connection closed
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          ' tidy up
          conn.Dispose()

        End Try

        Return result

      Finally

        ' Ensure Hour Glass is hidden
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

  End Class

End Namespace
