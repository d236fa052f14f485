' Reads and writes the gift answers attached to one tax return through stored procedures. Get
' keeps query results in an instance-level cache: it drops expired entries, reuses the newest
' match by TaxReturnID, or runs the query and caches the result, then applies per-user filtering.
' Save checks the user's identity, role and row permissions, then writes the values. When change
' logging is on, it first reads the stored values so it can record what changed. After the write
' it expires related cache and, if anything changed, re-reads the record to get its display name
' for the change log entry. Both methods stamp the last activity time and hide the hourglass
' callback in a Finally block.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Gift
Public Class API

#Region "Declarations"

  ''' <summary>
  ''' Cache shared by every Get call on this instance. BlockingCollection is thread-safe, which the
  ''' take-and-re-add expiry pass in Get relies on.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_Gift"

  ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id, so both zero and duplicate entries
      ' give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region "Api Constructor"

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    ' These credentials open a fresh connection on each cache miss in Get and on each Save.
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Get"

  Public Function [Get]( _
                         Optional TaxReturnID? As Integer = Nothing, _
                         Optional WebUID? As Integer = Nothing _
                       ) As CacheItem

    ' MasterData stays Nothing unless a cache hit replaces this item or the query fills it; the
    ' check further down uses that to decide whether to hit the database.
    Dim cacheResult As New CacheItem(TaxReturnID)
    cacheResult.ProcName = "usp_GetTaxReturn_Gift"
    cacheResult.RootName = "TaxReturn_Gift"
    cacheResult.RootDisplayName = "TDO"  'used for error messages
    Dim currentUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Now
    Try
      'hack to disable a user
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ' With row security on and no WebUID, the call returns at once through Finalise with its
        ' last flag True, touching neither the cache nor the database.
        cacheResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cacheResult
      Else
        If WebUID.HasValue Then
          ' The user lookup supplies the composite name passed to Finalise. A failed lookup ends
          ' the call and returns that lookup's error message.
          Dim userItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
          If Not userItem.Success Then
            cacheResult.Finalise(currentUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheResult
          Else
            currentUserName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If
      End If

      'expire any old cache
      For n = 1 To CacheItemList.Count
        ' Count is read once, so each item present at the start is taken once and re-added only if
        ' unexpired. For example, 3 items with 1 expired leave 2.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'get the cache item from the most recent
      For Each i As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

        ' Items are visited newest expiry first, so the first item whose TaxReturnID matches
        ' exactly becomes the result.
        If i.IsMaxRows Then
          If GeneralHelpers.ExactMatch(i.TaxReturnID, TaxReturnID) Then
            cacheResult = i
            Exit For
          Else
            Continue For
          End If
        End If

        If GeneralHelpers.ExactMatch(i.TaxReturnID, TaxReturnID) Then
          cacheResult = i
          Exit For
        End If

      Next

      If cacheResult.MasterData Is Nothing Then

        ' A cache miss gets a fresh id from the current tick count. Timeout, expiry and row limit
        ' are looked up per procedure through the enum key.
        cacheResult.CacheItemID = Date.Now.Ticks
        cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Gift)
        cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Gift)
        cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Gift)

        Using con As New Connection

          Dim cmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          cacheResult.Parameters = cacheResult.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open is turned into an exception, so the general Catch records the
            ' connection error through Finalise.
            If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)
            cmd = New SqlClient.SqlCommand With {.Connection = con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheResult.QueryTimeout, .CommandText = cacheResult.ProcName}
            cmd.Parameters.AddRange(cacheResult.SQLParameters.ToArray())
            da.SelectCommand = cmd
            ' BeginLoadData/EndLoadData suspend notifications and constraint checks while Fill
            ' loads the rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count
            ' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the first 500.
            ' If MaxRows is Nothing, the comparison is Nothing, which If treats as False.
            If rowCount > cacheResult.MaxRows Then
              cacheResult.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheResult.MaxRows.Value).CopyToDataTable
            End If
            cacheResult.MasterData = dt

            ' The item is cached only after a successful fill. Exceptions skip this line, so
            ' failed queries are never cached.
            CacheItemList.Add(cacheResult)

            cacheResult.Finalise(currentUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            cacheResult.Finalise(currentUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheResult.Finalise(currentUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' The connection is closed on both success and failure.
            con.CloseConn()
          End Try

        End Using

        ' On failure the item returns without the max-rows handler or user filtering.
        If Not cacheResult.Success Then Return cacheResult

      End If

      ' IsMaxRows stays set on the cached item, so the handler also fires on later cache hits.
      If cacheResult.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
      End If

      'apply linq filters to the cache
      Return cacheResult.ApplyLinq(WebUID)

    Finally
      ' Runs on every exit, including the early returns, even when the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function
#End Region

#Region "Save"

  Public Function Save( _
    TaxReturnID? As Integer, _
    ReceivedGiftYNAnswerID? As Integer, _
    ReceivedCorporateGiftYNAnswerID? As Integer, _
    GivenGiftYNAnswerID? As Integer, _
    WebUID? As Integer, _
    Optional ClientID? As Integer = Nothing _
  ) As ProcResult

    Dim paramList As New List(Of SqlClient.SqlParameter)
    Dim result As New ProcResult
    Dim currentUserName As String = Nothing
    ' A supplied TaxReturnID means an existing row is being edited. This choice drives
    ' ChangeLogHelper and the change log action (2 when an id was given, otherwise 1).
    Dim hasRowID As Boolean = TaxReturnID.HasValue
    ' The global flag is the default; when a WebUID is given, the user's own HASCHANGELOG value
    ' replaces it.
    Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = Now
    Try

      ' TaxReturnID is InputOutput so the procedure can hand back the saved row's id. ClientID is
      ' never sent; it only feeds the row security check.
      paramList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      paramList.Add(ParameterHelper.CreateParameter("ReceivedGiftYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ReceivedGiftYNAnswerID))
      paramList.Add(ParameterHelper.CreateParameter("ReceivedCorporateGiftYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ReceivedCorporateGiftYNAnswerID))
      paramList.Add(ParameterHelper.CreateParameter("GivenGiftYNAnswerID", SqlDbType.Int, ParameterDirection.Input, GivenGiftYNAnswerID))
      paramList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      With result
        .ProcName = "usp_SaveTaxReturn_Gift"
        .RootName = "TaxReturn_Gift"
        .Parameters = paramList
        .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE

        'hack to disable a user
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          .Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        Else
          If WebUID.HasValue Then
            'get the user name + HAS CHANGELOG
            Dim userItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
            If Not userItem.Success Then
              .Finalise(currentUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            Else
              currentUserName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
              ' The user's role id drives a full-access check against a fixed menu item. An empty
              ' result refuses the save.
              hasChangeLog = userItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

              'check we have an ADD/EDIT/DELETE capability for the related menu item
              userItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.[Get](561, userItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
              If Not userItem.Success Then
                .Finalise(currentUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                Return result
              Else
                If userItem.Data.IsEmpty Then
                  .Finalise(currentUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                  Return result
                End If
              End If

              'check we have row access to edit this item
              userItem = RENNONOR.DataLayer.RowSecurity.[Get](ClientID, WebUID, True, False)
              If Not userItem.Success Then
                .Finalise(currentUserName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
                Return result
              Else
                If userItem.Data.IsEmpty Then
                  .Finalise(currentUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                  Return result
                End If
              End If

            End If
          End If
        End If

        ' The hourglass appears only after every security check has passed.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim CL As New ChangeLogHelper(hasRowID, False, False)
        Dim currentItem As CacheItem = Nothing
        Dim linkedToRowID1 As Integer? = Nothing
        Dim linkedToText1 As String = Nothing
        Dim TaxReturnID_Old As Integer? = Nothing
        Dim ReceivedGiftYNAnswerID_Old As Integer? = Nothing
        Dim ReceivedCorporateGiftYNAnswerID_Old As Integer? = Nothing
        Dim GivenGiftYNAnswerID_Old As Integer? = Nothing

        If hasChangeLog Then

          If hasRowID Then

            ' The stored values are read before the write so Compare can diff old against new. A
            ' failed read aborts the save. Empty data leaves the old values Nothing, as for an
            ' insert.
            currentItem = RENNONOR.DataLayer.TaxReturn_Gift.[Get](TaxReturnID, WebUID)
            If Not currentItem.Success Then
              .Finalise(Nothing, Nothing, currentItem.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            Else
              If currentItem.Data.IsNotEmpty Then
                TaxReturnID_Old = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                ReceivedGiftYNAnswerID_Old = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.RECEIVEDGIFTYNANSWERID)
                ReceivedCorporateGiftYNAnswerID_Old = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.RECEIVEDCORPORATEGIFTYNANSWERID)
                GivenGiftYNAnswerID_Old = currentItem.Data.Rows(0).Field(Of Integer?)(Fields.GIVENGIFTYNANSWERID)
              End If
            End If

          End If

          CL.Compare(Of Integer?)("TaxReturnID", TaxReturnID, TaxReturnID_Old, Nothing, Nothing, False)
          ' Each Compare gets the new and old ids plus their YNAnswer display names. A Nothing id
          ' skips the lookup, and SafeRows(0)?. yields Nothing when no row comes back.
          CL.Compare(Of Integer?)("Received Gift from non-US Person?", ReceivedGiftYNAnswerID, ReceivedGiftYNAnswerID_Old, If(ReceivedGiftYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, ReceivedGiftYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(ReceivedGiftYNAnswerID_Old.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, ReceivedGiftYNAnswerID_Old, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          CL.Compare(Of Integer?)("Received Gift from non-US Corporation?", ReceivedCorporateGiftYNAnswerID, ReceivedCorporateGiftYNAnswerID_Old, If(ReceivedCorporateGiftYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, ReceivedCorporateGiftYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(ReceivedCorporateGiftYNAnswerID_Old.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, ReceivedCorporateGiftYNAnswerID_Old, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          CL.Compare(Of Integer?)("Made Gift?", GivenGiftYNAnswerID, GivenGiftYNAnswerID_Old, If(GivenGiftYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, GivenGiftYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(GivenGiftYNAnswerID_Old.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, GivenGiftYNAnswerID_Old, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

        End If

        Using con As New Connection

          Dim cmd As SqlClient.SqlCommand
          Dim startTicks As Long = Date.Now.Ticks

          Try
            If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)
            cmd = New SqlClient.SqlCommand With {.Connection = con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Gift), .CommandText = result.ProcName}
            cmd.Parameters.AddRange(paramList.ToArray)
            cmd.ExecuteNonQuery()

            ' A DBNull output id counts as a failure even if the procedure raised no error.
            If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
            .ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)

            ' Outside the web host, a cache-expiry record is also saved for this procedure.
            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Gift)
            .Finalise(currentUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlClient.SqlException
            .Finalise(currentUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            .Finalise(currentUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' Related cache is expired on every outcome. The change log is written only when
            ' logging is on, the save succeeded and Compare found differences. The re-read fetches
            ' TAXRETURNFULLNAME, using the id the procedure returned.
            CacheExpiry.ExpireSaveRelatedCache()
            'if the cache has been refreshed by the save then get the updated cache to grab the new DESCRIPTIONs
            If hasChangeLog AndAlso .Success AndAlso CL.HasChanges Then
              Dim newItem As CacheItem = RENNONOR.DataLayer.TaxReturn_Gift.[Get](.ReturnValue, WebUID)
              RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(hasRowID, 2, 1), CL.ChangeText, .ReturnValue, newItem.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), linkedToRowID1, linkedToText1, Constants.Enums.DBChangeLogKey.TaxReturn_Gift, WebUID, Nothing, Nothing)
            End If
            con.CloseConn()
          End Try

        End Using

      End With
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

    ' Early security returns also pass through the outer Finally, so the hourglass is hidden on
    ' every path.
    Return result

  End Function

#End Region

End Class
End Namespace
