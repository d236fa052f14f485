' Reads and saves one tax return's education-expense answer through stored procedures, keeping
' read results in an in-memory cache. Get checks row security and the calling user, purges expired
' entries, and reuses the newest cached item whose TaxReturnID matches. Otherwise it runs the read
' procedure, trims to the configured row cap and caches the table, then passes the result through
' ApplyLinq for the WebUID. Save checks user, role and row security, optionally gathers old and
' new values for a change log, runs the save procedure and expires related cache. Both report
' procedure and security failures through Finalise on the object they return.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_EducationExpense

  Public Class API

#Region "Private Properties"

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' A thread-safe collection shared by every Get on this instance, so concurrent calls can take
    ''' and re-add items.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName() As String = "TaxReturn_EducationExpense"

#End Region



#Region "Constructors and Dispose"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Public Properties"

#End Region

#Region "Public Methods"


#Region "Select"

    ''' <summary>
    ''' True only when exactly one cached item carries the ID. Zero matches and duplicate matches
    ''' both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim resultItem As CacheItem = New CacheItem(
          TaxReturnID
         )


      resultItem.ProcName = "usp_GetTaxReturn_EducationExpense"
      resultItem.RootName = "TaxReturn_EducationExpense"
      resultItem.RootDisplayName = "TDO"

      Dim username As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' With row security on, a call without a WebUID is finalised with its last flag set to
        ' True. It returns before any user lookup or query.
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return resultItem
        End If

        If WebUID IsNot Nothing Then
          Dim dbUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbUserCacheItem.Success Then
            resultItem.Finalise(username, Nothing, dbUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return resultItem
          End If
          ' The composite user name from the first row is passed to every later Finalise call.
          username = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' throw away expired cache items
        For n = 1 To CacheItemList.Count
          ' The loop bound is fixed at the starting count, and TryTake removes items in turn. Only
          ' unexpired items are re-added, so each entry is inspected once: of three items with one
          ' expired, two remain.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' take the last cache item that fits the parameter - sorting descending to get most recent item
        For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
          ' Items are scanned latest expiry first. The first whose TaxReturnID passes ExactMatch
          ' becomes the result, whether or not it was cut to MaxRows.
          If item.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
            resultItem = item
            Exit For
          Else
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              resultItem = item
              Exit For
            End If
          End If
        Next

        ' if cache doesn't exist - need to create from scratch
        If resultItem.MasterData Is Nothing Then

          ' A freshly constructed item has no MasterData, so reaching here means nothing matched.
          ' Its ID is the current tick count, and its timeout, lifetime and row cap come from
          ' per-procedure settings.
          resultItem.CacheItemID = DateTime.Now.Ticks
          resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_EducationExpense)
          resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_EducationExpense)
          resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_EducationExpense)

          ' get connection
          Dim telrarelConn As New Framework.Connection
          ' create a db command
          Dim sqlComm As SqlClient.SqlCommand
          ' create db adapter
          Dim sqlDA As New SqlClient.SqlDataAdapter
          ' create table to store data
          Dim masterData = New DataTable


          ' get current ticks so we can calculate procedure duration
          Dim getTicks As Long = DateTime.Now.Ticks

          resultItem.Parameters = resultItem.SQLParameters

          Try

            ' The hourglass is shown only on a cache miss, but the outer Finally hides it on every
            ' exit.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' get a connection to the db
            If Not telrarelConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(telrarelConn.ConnectionError)
            End If

            ' command object that will call the stored proc
            sqlComm = New SqlClient.SqlCommand
            With sqlComm
              .Connection = telrarelConn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = resultItem.QueryTimeout
              .CommandText = resultItem.ProcName
              .Parameters.AddRange(resultItem.SQLParameters.ToArray)
            End With

            ' attach cmd to adapter
            sqlDA.SelectCommand = sqlComm
            ' prepare data table to receive data
            masterData.BeginLoadData()
            ' get data
            sqlDA.Fill(masterData)
            masterData.EndLoadData()

            ' limit to maxrows
            Dim actualRows As Integer = masterData.Rows.Count
            ' Rows beyond the cap are dropped and IsMaxRows is set: with MaxRows 1000 and 1500
            ' rows fetched, the first 1000 are kept. If MaxRows has no value the comparison is not
            ' True and nothing is trimmed.
            If actualRows > resultItem.MaxRows Then
              resultItem.IsMaxRows = True
              masterData = masterData.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
            End If

            ' save to cache
            resultItem.MasterData = masterData
            ' Only a table that filled without an exception reaches the cache, because any throw
            ' above skips this Add.
            CacheItemList.Add(resultItem)

            ' complete
            resultItem.Finalise(username, getTicks, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlClient.SqlException
            ' SQL errors and other exceptions go to different Finalise arguments. The Success
            ' check after this block stops processing on failure.
            resultItem.Finalise(username, getTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            resultItem.Finalise(username, getTicks, Nothing, ex, Nothing, False)
          Finally
            ' The connection is closed and disposed, and the adapter disposed, on every path
            ' through the fill.
            If telrarelConn IsNot Nothing Then telrarelConn.CloseConn()
            telrarelConn.Dispose()
            sqlDA.Dispose()
          End Try

          ' stop processing if error raised
          If Not resultItem.Success Then Return resultItem

        End If

        If resultItem.IsMaxRows Then
          ' Raised for cache hits as well as fresh queries whenever the item was truncated.
          RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
        End If

        ' Callers receive the result of ApplyLinq for their WebUID.
        Return resultItem.ApplyLinq(WebUID)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

#Region " Save "

    Public Function Save(TaxReturnID As Integer?, EducationExpenseYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

      Dim procParams As New List(Of SqlClient.SqlParameter)
      Dim username As String = Nothing
      ' A supplied TaxReturnID marks an update of an existing return. With Nothing, the ID comes
      ' back only through the InputOutput parameter.
      Dim useChangeLog As Boolean = TaxReturnID IsNot Nothing
      ' Defaults from RENNONOR and is replaced by the user's own HASCHANGELOG value when a WebUID
      ' is given.
      Dim doChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' set up parameters
        ' -----------------
        procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("EducationExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, EducationExpenseYNAnswerID))
        procParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim procResult As New Framework.ProcResult With {
          .ProcName = "usp_SaveTaxReturn_EducationExpense",
          .RootName = "TaxReturn_EducationExpense",
          .Parameters = procParams,
          .ProcType = DAL.Constants.Enums.ProcType.SAVE
          }

        ' test for row sec
        ' ---------------
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' Same rule as Get: with row security on, a missing WebUID ends the save before any
          ' database work.
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If

        ' test for role sec
        ' -----------------
        If WebUID IsNot Nothing Then

          Dim dbUserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

          If Not dbUserCacheItem.Success Then
            procResult.Finalise(username, Nothing, dbUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If

          username = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          doChangeLog = dbUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' The user's role must have full access here. An empty result counts as no permission.
          Dim dbUserRoleSecurityIsFullAccess = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not dbUserRoleSecurityIsFullAccess.Success Then
            procResult.Finalise(username, Nothing, dbUserRoleSecurityIsFullAccess.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GeneralHelpers.IsEmpty(dbUserRoleSecurityIsFullAccess.Data) Then
            procResult.Finalise(username, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If

        End If

        ' test for row sec
        ' -----------------
        If WebUID IsNot Nothing Then
          ' Row security is checked against the optional ClientID, which is not sent to the save
          ' procedure itself.
          Dim rowSecurityGet = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not rowSecurityGet.Success Then
            procResult.Finalise(username, Nothing, rowSecurityGet.ExtendedErrorMessage, Nothing, Nothing, False)
            Return procResult
          End If
          If GeneralHelpers.IsEmpty(rowSecurityGet.Data) Then
            procResult.Finalise(username, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return procResult
          End If
        End If

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim changeLogHelper As New DAL.Helpers.ChangeLogHelper(useChangeLog, False, False)

        ' get current values
        ' ------------------
        Dim getTDO As CacheItem = Nothing
        ' These stay Nothing in this silo and reach ChangeLog.Save as they are.
        Dim relatedSiloPrimaryKey As Integer? = Nothing
        Dim relatedSiloLabel As String = Nothing
        Dim actualTAXRETURNID As Integer? = Nothing
        Dim actualEDUCATIONEXPENSEYNANSWERID As Integer? = Nothing

        If doChangeLog Then

          ' Old values exist only for an update, so a new record compares against Nothing. The
          ' read goes through Get, which may answer from the cache.
          If useChangeLog Then
            getTDO = RENNONOR.DataLayer.TaxReturn_EducationExpense.Get(TaxReturnID, WebUID)
            If Not getTDO.Success Then
              procResult.Finalise(Nothing, Nothing, getTDO.ExtendedErrorMessage, Nothing, Nothing, False)
              Return procResult
            End If
            If GeneralHelpers.IsNotEmpty(getTDO.Data) Then
              With getTDO.Data.Rows(0)
                actualTAXRETURNID = .Field(Of Integer?)(Fields.TAXRETURNID)
                actualEDUCATIONEXPENSEYNANSWERID = .Field(Of Integer?)(Fields.EDUCATIONEXPENSEYNANSWERID)
              End With
            End If
          End If

          changeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, actualTAXRETURNID, Nothing, Nothing, False)
          ' Besides the raw IDs, YNAnswer names are looked up as readable labels. The lookup is
          ' skipped when an ID is Nothing, and the ?. yields Nothing when SafeRows gives no row.
          changeLogHelper.Compare(Of Integer?)("US Educational Expenses?", EducationExpenseYNAnswerID, actualEDUCATIONEXPENSEYNANSWERID, If(EducationExpenseYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, EducationExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(actualEDUCATIONEXPENSEYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, actualEDUCATIONEXPENSEYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)

        End If

        ' save to db
        ' ----------
        Dim telrarelConn As New Framework.Connection
        Dim sqlComm As SqlClient.SqlCommand
        Dim getTicks As Long = DateTime.Now.Ticks

        Try

          ' get a connection to the db
          If Not telrarelConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(telrarelConn.ConnectionError)
          End If

          ' command object that will call the stored proc
          sqlComm = New SqlClient.SqlCommand
          With sqlComm
            .Connection = telrarelConn.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_EducationExpense)
            .CommandText = procResult.ProcName
            .Parameters.AddRange(procParams.ToArray)
          End With

          ' run procedure
          sqlComm.ExecuteNonQuery()
          ' A DBNull output means no ID came back. Throwing here lands in the Catch below, so the
          ' caller gets a failed result instead of an exception.
          If sqlComm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxReturnID")
          Else
            procResult.ReturnValue = DirectCast(sqlComm.Parameters("@TaxReturnID").Value, Integer?)
          End If

          'remove users web cache records
          If Not RENNONOR.IsWeb Then
            ' Outside the web host, an expiry entry is saved for this procedure's data.
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_EducationExpense)
          End If

          ' complete
          procResult.Finalise(username, getTicks, Nothing, Nothing, Nothing, False)
          Return procResult

        Catch sqlEx As SqlClient.SqlException
          procResult.Finalise(username, getTicks, Nothing, Nothing, sqlEx, False)
          Return procResult
        Catch ex As Exception
          procResult.Finalise(username, getTicks, Nothing, ex, Nothing, False)
          Return procResult
        Finally
          ' This Finally runs after a Return above has fixed procResult, so related caches are
          ' expired even on failure. The change log is written only for a successful save with
          ' changes. The saved record is re-read to label the entry with its TAXRETURNFULLNAME,
          ' and the kind passed is 2 or 1 depending on useChangeLog.
          CacheExpiry.ExpireSaveRelatedCache()
          If doChangeLog AndAlso procResult.Success AndAlso changeLogHelper.HasChanges Then
            Dim getSaved = RENNONOR.DataLayer.TaxReturn_EducationExpense.Get(procResult.ReturnValue, WebUID)
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(useChangeLog, 2, 1), changeLogHelper.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(getSaved.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), relatedSiloPrimaryKey, relatedSiloLabel, Constants.Enums.DBChangeLogKey.TaxReturn_EducationExpense, WebUID, Nothing, Nothing)
          End If
          If telrarelConn IsNot Nothing Then telrarelConn.CloseConn()
          telrarelConn.Dispose()
        End Try

      Finally
        ' Hides the hourglass on every exit, including the security early returns that never
        ' showed it.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

#End Region

  End Class

End Namespace
