Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.CCHTaxReturnImportLog

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of Silos.CCHTaxReturnImportLog.CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnImportLog"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries this ID. No match or a duplicate ID both
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the log rows for these filters. A cached item that covers the filters is reused;
    ''' otherwise the stored procedure is called and its result is cached. The result is always a
    ''' filtered copy, never the cached item itself.
    ''' </summary>
    Public Function [Get](
      Optional TaxReturnImportLogID As Integer? = Nothing,
      Optional DBSearchText As String = Nothing,
      Optional DateFrom As Date? = Nothing,
      Optional DateTo As Date? = Nothing,
      Optional CCHImportStatusID As Integer? = Nothing,
      Optional IsSuppressed As Boolean = False) As CacheItem

      ' new cache item
      Dim resultItem As New CacheItem(
          TaxReturnImportLogID:=TaxReturnImportLogID,
          DBSearchText:=DBSearchText,
          DateFrom:=DateFrom,
          DateTo:=DateTo,
          CCHImportStatusID:=CCHImportStatusID,
          IsSuppressed:=IsSuppressed)

      With resultItem
        .ProcName = "usp_GetCCHTaxReturnImportLog"
        .RootName = "CCHTaxReturnImportLog"
        .RootDisplayName = "CCHTaxReturnImportLog"
      End With

      Dim errMessage As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now

      ' this needs to be try finally to ensure hourglass is hidden in the event of an unexpected error
      Try

        ' purge cache
        For n = 1 To CacheItemList.Count
          Dim taken As Silos.CCHTaxReturnImportLog.CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' find suitable item: 1) if the current exists and isn't max rows and matches current filter params then reapply filter and return.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          ' same as any address/register call, if the item is MaxRows, then check if it matches the current
          ' filter params without checking whether it's a subset of another cache item like usual
          ' If it is a match, assume it's the best possible match because even if another item
          ' exists with the same filter params, it should have been loaded over by now and disregard it in
          ' this case
          If item.IsMaxRows Then
            ' A truncated item holds only the first MaxRows rows, so narrowing it in memory could
            ' miss rows. It can only serve a request with identical filter values.
            If Not item.TaxReturnImportLogID.ExactMatch(TaxReturnImportLogID) OrElse
            Not item.DBSearchText.ExactMatch(DBSearchText) OrElse
            Not item.DateFrom.ExactMatch(DateFrom) OrElse
            Not item.DateTo.ExactMatch(DateTo) OrElse
            Not item.CCHImportStatusID.ExactMatch(CCHImportStatusID) OrElse
            Not (item.IsSuppressed.ExactMatch(IsSuppressed)) Then
              Continue For
            End If
            resultItem = item
            Exit For
          End If

          ' control cache
          If item.TaxReturnImportLogID.HasValue AndAlso
      (Not item.TaxReturnImportLogID.ExactMatch(TaxReturnImportLogID)) Then
            ' An item loaded for one log ID holds only that row, so it can serve only the same ID.
            ' An item loaded without an ID holds all IDs and ApplyLinq narrows it.
            Continue For
          End If
          ' ApplyLinq has no filter for search text or dates, so these must match exactly or the
          ' wrong rows come back.
          If (item.DBSearchText = DBSearchText) AndAlso
            (item.DateFrom.ExactMatch(DateFrom)) AndAlso
            (item.DateTo.ExactMatch(DateTo)) Then

            ' Same rule as the log ID: an item loaded without a status can be narrowed, but one
            ' loaded for a status cannot serve other statuses.
            If item.CCHImportStatusID.HasValue AndAlso
              (Not item.CCHImportStatusID.ExactMatch(CCHImportStatusID)) Then
              Continue For
            End If
            ' An item loaded with IsSuppressed True serves only True requests. An item loaded with
            ' False is reused for True requests, and ApplyLinq keeps only its suppressed rows.
            If (item.IsSuppressed = True) AndAlso (Not item.IsSuppressed = IsSuppressed) Then
              Continue For
            End If
            resultItem = item
            Exit For
          End If
        Next

        ' if the cache item has no masterdata yet, the reuse it and just populate master data
        If resultItem.MasterData Is Nothing Then

          ' set cache item properties
          resultItem.CacheItemID = Date.Now.Ticks
          resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetCCHTaxReturnImportLog)
          resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetCCHTaxReturnImportLog)
          resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetCCHTaxReturnImportLog)

          ' if we don't have a suitable cache item, go get it now
          Dim dbConn As New Connection
          Dim qryCommand As SqlClient.SqlCommand
          Dim qryAdapter As New SqlClient.SqlDataAdapter
          Dim qryData As New DataTable
          ' Start ticks handed to Finalise with the outcome.
          Dim sw As Long = Date.Now.Ticks

          ' set cache item params
          resultItem.Parameters = resultItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' open db connection and setup command and adapter
            If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' Turning a failed open into an exception sends it through the same Finalise path as
              ' query errors.
              Throw New Exception(dbConn.ConnectionError)
            End If

            qryCommand = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}
            ' SQLParameters builds new SqlParameter objects on every read. A SqlParameter can
            ' belong to only one command's collection.
            qryCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)
            qryAdapter.SelectCommand = qryCommand

            ' load datatable
            qryData.BeginLoadData()
            qryAdapter.Fill(qryData)
            qryData.EndLoadData()

            ' check if max rows breached
            If qryData.Rows.Count > resultItem.MaxRows Then
              ' Flagged only when rows exceed MaxRows. For example, with MaxRows 500, 501 rows are
              ' flagged and trimmed to 500, but exactly 500 rows are not flagged.
              resultItem.IsMaxRows = True
              ' only take top maxrows from table if breached
              qryData = qryData.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
            End If

            ' load masterdata into cache item
            resultItem.MasterData = qryData

            ' assuming we've got this far then add it to the cache
            CacheItemList.Add(resultItem)

            ' Only a load that reached this point was added to the cache, so failed loads are
            ' never reused.
            resultItem.Finalise(errMessage, sw, Nothing, Nothing, Nothing, Nothing)

          Catch ex1 As SqlClient.SqlException
            resultItem.Finalise(errMessage, sw, Nothing, Nothing, ex1, Nothing)
          Catch ex2 As Exception
            resultItem.Finalise(errMessage, sw, Nothing, ex2, Nothing, Nothing)
          Finally
            ' Runs on success and failure alike, so the connection and adapter are always
            ' released.
            dbConn?.CloseConn()
            dbConn.Dispose()
            qryAdapter.Dispose()
          End Try

          ' on any custom fail, return back and don't bother trying to apply any linq
          If Not resultItem.Success Then
            ' A failed item goes back unfiltered, and its MasterData may be Nothing.
            Return resultItem
          End If

        End If

        If resultItem.IsMaxRows Then
          ' Fires on every return of a truncated result, including cache hits.
          RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
        End If

        ' lastly apply linq criteria and return
        Return resultItem.ApplyLinq(TaxReturnImportLogID, CCHImportStatusID, IsSuppressed)

      Finally
        ' Runs on every exit, including the early return and exceptions from ApplyLinq, so the
        ' hourglass never stays shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Saves one log entry. ReturnValue carries the log ID that the procedure hands back.
    ''' </summary>
    Public Function Save(
         TaxReturnImportLogID As Integer?,
         CCHReturnID As String,
         ClientRef As String,
         TaxYear As Integer?,
         Optional ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlClient.SqlParameter)
      Dim errMessage As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' InputOutput lets the procedure write the saved entry's ID back into this parameter.
        params.Add(ParameterHelper.CreateParameter("TaxReturnImportLogID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnImportLogID))
        params.Add(ParameterHelper.CreateParameter("CCHReturnID", SqlDbType.VarChar, ParameterDirection.Input, CCHReturnID))
        params.Add(ParameterHelper.CreateParameter("ClientRef", SqlDbType.VarChar, ParameterDirection.Input, ClientRef))
        params.Add(ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear))

        Dim result As New ProcResult With {.ProcName = "usp_SaveCCHTaxReturnImportLog", .RootName = "CCHTaxReturnImportLog", .Parameters = params, .ProcType = Enums.ProcType.SAVE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        ' call proc
        Dim dbConn As New Connection
        Dim cmdSave As SqlClient.SqlCommand
        Dim sw As Long = Date.Now.Ticks

        Try
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If

          cmdSave = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveCCHTaxReturnImportLog), .CommandText = result.ProcName}
          cmdSave.Parameters.AddRange(params.ToArray)
          cmdSave.ExecuteNonQuery()

          ' A null ID from the procedure counts as a failed save.
          If cmdSave.Parameters("@" & "TaxReturnImportLogID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnImportLogID")
          Else
            result.ReturnValue = cmdSave.Parameters("@" & "TaxReturnImportLogID").Value
          End If
          result.Finalise(errMessage, sw, Nothing, Nothing, Nothing, Nothing)

        Catch ex1 As SqlClient.SqlException
          result.Finalise(errMessage, sw, Nothing, Nothing, ex1, Nothing)
        Catch ex2 As Exception
          result.Finalise(errMessage, sw, Nothing, ex2, Nothing, Nothing)
        Finally
          ' Clearing in Finally means even a failed save drops both caches, so the next Get
          ' reloads.
          CacheExpiry.ExpireSaveRelatedCache()
          dbConn?.CloseConn()
          dbConn.Dispose()
        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
