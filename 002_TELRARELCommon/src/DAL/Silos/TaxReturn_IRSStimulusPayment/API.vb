' Reads and writes the stimulus-payment answers attached to a tax return through two stored
' procedures, with an in-memory cache in front of reads. Get checks row security and the calling
' user, prunes expired cache entries and reuses a cached result whose TaxReturnID matches exactly.
' On a miss it fills a DataTable capped at a configured row limit and caches it. Save checks user,
' role and row permissions, optionally builds a field-by-field change log from the stored row,
' runs the save procedure and reads the key back from an output parameter. Both report permission
' and database failures through Finalise on their result object, and both hide the shared
' hourglass on exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxReturn_IRSStimulusPayment
''' <summary>
''' Each instance owns its own cache list, so cached reads are shared only among callers holding the
''' same instance.
''' </summary>
Public Class API
  ''' <summary>
  ''' Credentials for every connection opened by Get and Save; set once in the constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Cache of earlier Get results, held in a thread-safe collection because Get takes entries out
  ''' and re-adds them while pruning.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "TaxReturn_IRSStimulusPayment"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID; zero matches and duplicate matches both
    ''' give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id
                    Select item).Count = 1
        End Get
    End Property


    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Returns a CacheItem whose success and error are set by Finalise, so a database failure comes
    ''' back as an unsuccessful item rather than as an exception.
    ''' </summary>
    Public Function [Get](ByVal Optional TaxReturnID As Integer? = Nothing, ByVal Optional WebUID As Integer? = Nothing) As CacheItem

        ' Starts as a fresh item for this key and is replaced below if a matching cached entry is
        ' found, so the later MasterData test tells a hit from a miss.
        Dim CacheItem As New CacheItem(TaxReturnID)
        CacheItem.ProcName = "usp_GetTaxReturn_IRSStimulusPayment"
        CacheItem.RootName = "TaxReturn_IRSStimulusPayment"
        CacheItem.RootDisplayName = "TDO"

        Dim CompositeUserName As String = Nothing

        ' Recorded before any checks, so even rejected calls count as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, an anonymous call is finalised with the last flag set and
            ' returns without touching the cache or the database. The outer Finally still hides
            ' the hourglass, although it was never shown on this path.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return CacheItem
            End If

            ' The user lookup supplies only the composite name passed to Finalise; a failed lookup
            ' ends the call with that lookup's error message.
            If WebUID.HasValue Then
                Dim CacheItemUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not CacheItemUser.Success Then
                    CacheItem.Finalise(CompositeUserName, Nothing, CacheItemUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return CacheItem
                Else
                    CompositeUserName = CacheItemUser.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Pruning pass. The count is read once, and each step takes one entry and puts it back
            ' only if its expiry is still in the future. With the default queue backing, kept
            ' entries move to the back, so 3 entries with one expired become 2 entries after 3
            ' steps.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry comes first, so when several entries share a key the most recently
            ' cached one wins. Both branches below accept an entry only on an exact TaxReturnID
            ' match, whether or not it was row-capped.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Not item.TaxReturnID.ExactMatch(TaxReturnID) Then Continue For
                    CacheItem = item
                    Exit For
                End If

                If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                    CacheItem = item
                    Exit For
                End If
      Next

      ' Only a cache miss reaches the database; a hit skips straight to the max-rows handling and
      ' ApplyLinq.
      If CacheItem.MasterData Is Nothing Then
            ' The current tick count becomes the ID that CacheExists searches for.
            CacheItem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, cache lifetime and row cap all come from per-procedure settings in the data
            ' layer.
            CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_IRSStimulusPayment)
            CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_IRSStimulusPayment)
            CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_IRSStimulusPayment)

            Dim dbc As New Connection
            Dim Cmd As SqlCommand
            Dim Adapter As New SqlDataAdapter
            Dim DT As New DataTable
            Dim StartTicks As Long = DateTime.Now.Ticks

            ' Stores the parameter set on the item alongside the data it produced.
            CacheItem.Parameters = CacheItem.SQLParameters

            Try
              ' The hourglass is shown only on this database path, but it is hidden in the outer
              ' Finally on every path.
              RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open is turned into an exception, so it lands in the generic catch below with
          ' the connection's error text.
          If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)

          Cmd = New SqlCommand With {
              .Connection = dbc.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
          }

          Cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
          Adapter.SelectCommand = Cmd
          DT.BeginLoadData()
          Adapter.Fill(DT)
          DT.EndLoadData()

          Dim RowCount As Integer = DT.Rows.Count
          ' Rows beyond the cap are dropped and the item is flagged. For example, with MaxRows 500
          ' and 620 rows returned, the first 500 rows are kept and IsMaxRows is set.
          If RowCount > CacheItem.MaxRows Then
            CacheItem.IsMaxRows = True
            DT = DT.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
          End If

          CacheItem.MasterData = DT
          ' The entry is added to the cache before Finalise and only after a successful fill. An
          ' exception above skips this line, so failed fetches are never cached.
          CacheItemList.Add(CacheItem)
          CacheItem.Finalise(CompositeUserName, StartTicks, Nothing, Nothing, Nothing, False)

        Catch SQLEx As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, so the
                    ' result can tell them apart.
                    CacheItem.Finalise(CompositeUserName, StartTicks, Nothing, Nothing, SQLEx, False)
        Catch ex As Exception
          CacheItem.Finalise(CompositeUserName, StartTicks, Nothing, ex, Nothing, False)
            Finally
              ' Runs whether or not the fill succeeded, releasing the connection and the adapter.
              If dbc IsNot Nothing Then
                dbc.CloseConn()
              End If
              dbc.Dispose()
              Adapter.Dispose()
            End Try
          ' A failed fetch returns here, skipping the max-rows handling and ApplyLinq.
          If Not CacheItem.Success Then Return CacheItem

        End If

            ' Raised for both fresh and cached capped results, so the caller is told every time
            ' the data has been truncated.
            If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

            ' The caller receives what ApplyLinq produces for this WebUID, not the cached item
            ' itself.
            Return CacheItem.ApplyLinq(WebUID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


    ''' <summary>
    ''' A value in TaxReturnID marks the call as an edit for change logging. The key sent back by
    ''' the procedure is placed in ReturnValue, and refusals and database errors come back through
    ''' Finalise on the ProcResult.
    ''' </summary>
    Public Function Save( _
    ByVal TaxReturnID As Integer?,
    ByVal IRSStimulusPaymentYNAnswerID As Integer?,
    ByVal IRSStimulusPaymentAmt As Decimal?,
    ByVal IRSStimulus2ndPaymentYNAnswerID As Integer?,
    ByVal IRSStimulus2ndPaymentAmt As Decimal?,
    ByVal IRSStimulus3rdPaymentYNAnswerID As Integer?,
    ByVal IRSStimulus3rdPaymentAmt As Decimal?,
    ByVal IRSNotice1444YNAnswerID As Integer?,
    ByVal WebUID As Integer?,
    ByVal Optional ClientID As Integer? = Nothing
 ) As ProcResult

    Dim SQLParameters As New List(Of SqlParameter)
    Dim CompositeUserName As String = Nothing
    Dim IsEdit As Boolean = TaxReturnID.HasValue
    ' Global default, replaced by the user's own change-log flag when a WebUID is given.
    Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      ' Declared InputOutput so the procedure can send the key back; it is read after execution.
      SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulusPaymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSStimulusPaymentYNAnswerID))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulusPaymentAmt", SqlDbType.Decimal, ParameterDirection.Input, IRSStimulusPaymentAmt))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulus2ndPaymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSStimulus2ndPaymentYNAnswerID))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulus2ndPaymentAmt", SqlDbType.Decimal, ParameterDirection.Input, IRSStimulus2ndPaymentAmt))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulus3rdPaymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSStimulus3rdPaymentYNAnswerID))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSStimulus3rdPaymentAmt", SqlDbType.Decimal, ParameterDirection.Input, IRSStimulus3rdPaymentAmt))
      SQLParameters.Add(ParameterHelper.CreateParameter("IRSNotice1444YNAnswerID", SqlDbType.Int, ParameterDirection.Input, IRSNotice1444YNAnswerID))
      SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim ProcResult As New ProcResult() With {
          .ProcName = "usp_SaveTaxReturn_IRSStimulusPayment",
          .RootName = "TaxReturn_IRSStimulusPayment",
          .Parameters = SQLParameters,
          .ProcType = Enums.ProcType.SAVE
      }

      ' Same anonymous-call rule as Get: the call is finalised with the last flag set and returns
      ' before any check or save.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return ProcResult
      End If

      If WebUID.HasValue Then

        Dim cachedUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not cachedUser.Success Then
          ProcResult.Finalise(CompositeUserName, Nothing, cachedUser.ExtendedErrorMessage, Nothing, Nothing, False)
          Return ProcResult
        Else
          CompositeUserName = cachedUser.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          HasChangeLog = cachedUser.Data.Rows(0).Field(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Role check for the user's role ID. A successful but empty result means no full access,
          ' and the save is refused with a message.
          cachedUser = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cachedUser.Data.Rows(0).Field(Of Integer)(Global.TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
          If Not cachedUser.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, cachedUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          Else
            If cachedUser.Data.IsEmpty Then
              ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
              Return ProcResult
            End If
          End If

          ' Row-level check against ClientID for this user; here too an empty result refuses the
          ' save.
          cachedUser = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not cachedUser.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, cachedUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          Else
            If cachedUser.Data.IsEmpty Then
              ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
              Return ProcResult
            End If
          End If
        End If

      End If
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim changeLogHelper As New ChangeLogHelper(IsEdit, False, False)

      Dim P As CacheItem = Nothing
                Dim ParentID As Integer? = Nothing
                Dim ParentName As String = Nothing
                Dim saveTaxReturnID As Integer? = Nothing
                Dim saveIRSStimulusPaymentYNAnswerID As Integer? = Nothing
                Dim saveIRSStimulusPaymentAmt As Decimal? = Nothing
                Dim saveIRSStimulus2ndPaymentYNAnswerID As Integer? = Nothing
                Dim saveIRSStimulus2ndPaymentAmt As Decimal? = Nothing
                Dim saveIRSStimulus3rdPaymentYNAnswerID As Integer? = Nothing
                Dim saveIRSStimulus3rdPaymentAmt As Decimal? = Nothing
                Dim saveIRSNotice1444YNAnswerID As Integer? = Nothing

      ' Change logging snapshots the current row first. For a new record the save* snapshots stay
      ' Nothing, so every supplied value is compared against Nothing.
      If HasChangeLog Then

        If IsEdit Then

          ' A failed read of the current row aborts the save before anything is written.
          P = RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.Get(TaxReturnID, WebUID)
          If Not P.Success Then
            ProcResult.Finalise(Nothing, Nothing, P.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          ' An empty result leaves the snapshots at Nothing, so the edit is logged as if the
          ' fields had been blank before.
          If P.Data.IsNotEmpty Then
            saveTaxReturnID = P.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            saveIRSStimulusPaymentYNAnswerID = P.Data.Rows(0).Field(Of Integer?)(Fields.IRSSTIMULUSPAYMENTYNANSWERID)
                            saveIRSStimulusPaymentAmt = P.Data.Rows(0).Field(Of Decimal?)(Fields.IRSSTIMULUSPAYMENTAMT)
                            saveIRSStimulus2ndPaymentYNAnswerID = P.Data.Rows(0).Field(Of Integer?)(Fields.IRSSTIMULUS2NDPAYMENTYNANSWERID)
                            saveIRSStimulus2ndPaymentAmt = P.Data.Rows(0).Field(Of Decimal?)(Fields.IRSSTIMULUS2NDPAYMENTAMT)
                            saveIRSStimulus3rdPaymentYNAnswerID = P.Data.Rows(0).Field(Of Integer?)(Fields.IRSSTIMULUS3RDPAYMENTYNANSWERID)
                            saveIRSStimulus3rdPaymentAmt = P.Data.Rows(0).Field(Of Decimal?)(Fields.IRSSTIMULUS3RDPAYMENTAMT)
                            saveIRSNotice1444YNAnswerID = P.Data.Rows(0).Field(Of Integer?)(Fields.IRSNOTICE1444YNANSWERID)
          End If

        End If

                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, saveTaxReturnID, Nothing, Nothing, False)
                    ' Yes/no answers are logged by name as well as by ID. Each present ID is
                    ' looked up through YNAnswer, and SafeRows(0)?. yields Nothing when no row
                    ' comes back, so each such line can make up to two extra lookups.
                    changeLogHelper.Compare("Received 1st Stimulus Payment?", IRSStimulusPaymentYNAnswerID, saveIRSStimulusPaymentYNAnswerID, If(IRSStimulusPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, IRSStimulusPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(saveIRSStimulusPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, saveIRSStimulusPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Amount", IRSStimulusPaymentAmt, saveIRSStimulusPaymentAmt, Nothing, Nothing, False)
                    changeLogHelper.Compare("Received 2nd Stimulus Payment?", IRSStimulus2ndPaymentYNAnswerID, saveIRSStimulus2ndPaymentYNAnswerID, If(IRSStimulus2ndPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, IRSStimulus2ndPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(saveIRSStimulus2ndPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, saveIRSStimulus2ndPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Amount", IRSStimulus2ndPaymentAmt, saveIRSStimulus2ndPaymentAmt, Nothing, Nothing, False)
                    changeLogHelper.Compare("Received 3rd Stimulus Payment?", IRSStimulus3rdPaymentYNAnswerID, saveIRSStimulus3rdPaymentYNAnswerID, If(IRSStimulus3rdPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, IRSStimulus3rdPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(saveIRSStimulus3rdPaymentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, saveIRSStimulus3rdPaymentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    changeLogHelper.Compare("Amount", IRSStimulus3rdPaymentAmt, saveIRSStimulus3rdPaymentAmt, Nothing, Nothing, False)
                    changeLogHelper.Compare("Received IRS Notice 1444?", IRSNotice1444YNAnswerID, saveIRSNotice1444YNAnswerID, If(IRSNotice1444YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, IRSNotice1444YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(saveIRSNotice1444YNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, saveIRSNotice1444YNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Global.TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If

      ' The connection opens only after the permission checks and the change-log snapshot are
      ' settled, so a refused save never runs the save procedure.
      Dim dbc As New Connection
      Dim Cmd As SqlCommand
      Dim StartTicks As Long = DateTime.Now.Ticks

      Try

        If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)

        Cmd = New SqlCommand With {
          .Connection = dbc.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_IRSStimulusPayment),
          .CommandText = ProcResult.ProcName
        }

        Cmd.Parameters.AddRange(SQLParameters.ToArray)
        Cmd.ExecuteNonQuery()

        ' A null key after execution counts as a failure and goes to the generic catch, leaving
        ' ReturnValue unset.
        If Cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxReturnID")
        Else
          ProcResult.ReturnValue = Cmd.Parameters("@TaxReturnID").Value
        End If

        ' Outside the web host, a successful save also records a cache-expiry entry for this
        ' procedure.
        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_IRSStimulusPayment)

        ProcResult.Finalise(CompositeUserName, StartTicks, Nothing, Nothing, Nothing, False)

              Return ProcResult

            Catch SQLEx As SqlException
        ProcResult.Finalise(CompositeUserName, StartTicks, Nothing, Nothing, SQLEx, False)
        Return ProcResult

      Catch ex As Exception
        ProcResult.Finalise(CompositeUserName, StartTicks, Nothing, ex, Nothing, False)
        Return ProcResult

      Finally
        ' Runs on success and on failure alike, before the change log is written.
        CacheExpiry.ExpireSaveRelatedCache()
                  ' The change log is written only for a successful save that changed something.
                  ' It re-reads the saved row to get its full name and passes 2 for an edit and 1
                  ' for an insert; ParentID and ParentName are still Nothing here.
                  If HasChangeLog AndAlso ProcResult.Success AndAlso changeLogHelper.HasChanges Then
                      P = RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.Get(ProcResult.ReturnValue, WebUID)
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsEdit, 2, 1), changeLogHelper.ChangeText, ProcResult.ReturnValue, (P.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME)), ParentID, ParentName, Enums.DBChangeLogKey.TaxReturn_IRSStimulusPayment, WebUID, Nothing, Nothing)
          End If
        If dbc IsNot Nothing Then
          dbc.CloseConn()
        End If
        dbc.Dispose()
      End Try

    Finally
      ' Hides the hourglass on every exit, including the permission refusals that returned before
      ' it was shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function


End Class
End Namespace
