' Reads and saves rows of the TaxReturn_NonUSEmployment table through stored procedures, with an
' in-memory result cache for reads. Get checks row security and the user record, drops expired
' entries from CacheItemList, reuses a cached item whose TaxReturnID matches, and otherwise
' queries, caps the rows at MaxRows and caches the result. Save runs role and row security checks,
' reads the old values through the data layer's TaxReturn_NonUSEmployment Get so it can build a
' change log, and then runs the save procedure. After that it expires related cache and writes the
' change log. Both methods stamp RENNONOR.LastActivityDateTime and pair the optional show and hide
' hourglass callbacks.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_NonUSEmployment

  Public Class API

#Region "Config"

    ''' <summary>
    ''' Connection details used for every connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Cache Variables"

    ''' <summary>
    ''' Cached query results for this silo. The BlockingCollection supports the TryTake and Add
    ''' calls that Get uses to rebuild the list without its expired entries.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturn_NonUSEmployment"

#End Region

    ''' <summary>
    ''' Returns True only when exactly one cached item has this CacheItemID. Zero matches and
    ''' duplicate matches both give False. Because this is the Default property, it can be called as
    ''' api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return Enumerable.Count(Of CacheItem)(CacheItemList.Where(Function(item) item.CacheItemID = id)) = 1
      End Get
    End Property

    ''' <summary>
    ''' Only stores the credentials, and the cache starts empty.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials
    End Sub

#Region "Get"

    ''' <summary>
    ''' Returns a cached or freshly queried item, passed through ApplyLinq(WebUID). Both arguments
    ''' are optional, and WebUID also drives the security checks.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      ' MasterData on this new item stays Nothing unless a cached match replaces it. Get later
      ' tests MasterData to decide whether to query.
      Dim retObj As New CacheItem(TaxReturnID)

      retObj.ProcName = "usp_GetTaxReturn_NonUSEmployment"
      retObj.RootName = "TaxReturn_NonUSEmployment"
      retObj.RootDisplayName = "TDO"

      Dim compositeUserName As String = Nothing

      ' Activity time is recorded even when the request is refused below.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' With row security on, a call without a user is finalised with the last flag set to True
        ' and returned without touching the cache or database.
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          retObj.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return retObj
        End If

        'start RoleSecurity
        If WebUID.HasValue Then

          ' A failed user lookup is finalised with its extended error message. Otherwise the
          ' composite user name from the first row is passed to every later Finalise call.
          Dim r As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not r.Success Then
            retObj.Finalise(compositeUserName, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
            Return retObj
          End If

          compositeUserName = r.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        End If
        'end RoleSecurity

        'just in case - weed out expired items
        For n = 1 To CacheItemList.Count
          ' The loop runs Count times, as read at the start. Each pass takes one item and re-adds
          ' it only if its expiry is still in the future. For example, with 3 items and one
          ' expired, 2 remain afterwards.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
        Next

        'do we have the data cached: re-look open for possible return items
        For Each item In From x In CacheItemList Order By x.ExpiryDateTime Descending

          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              retObj = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              retObj = item
              Exit For
            End If
          End If

        Next

        ' A cache miss has no MasterData, so the per-silo settings are loaded and the procedure is
        ' run.
        If retObj.MasterData Is Nothing Then 'no lets go get it

          ' The tick count becomes the CacheItemID that CacheExists searches for.
          retObj.CacheItemID = Date.Now.Ticks
          retObj.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(SilosEnum.TaxReturn_NonUSEmployment)
          retObj.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(SilosEnum.TaxReturn_NonUSEmployment)
          retObj.MaxRows = RENNONOR.DataLayer.GetMaxRows(SilosEnum.TaxReturn_NonUSEmployment)

          Dim dal As New Connection()
          Dim comm As SqlCommand
          Dim da As New SqlDataAdapter()
          Dim dt As New DataTable() 'return data goes here 
          ' This separate tick value is passed to Finalise on every path of the query.
          Dim id As Long = Date.Now.Ticks

          retObj.Parameters = retObj.SQLParameters


          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' OpenConn reports failure by returning False. Its message is rethrown so that the
            ' general Catch finalises the item.
            If Not dal.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dal.ConnectionError)
            End If

            comm = New SqlCommand() With {.Connection = dal.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = retObj.QueryTimeout, .CommandText = retObj.ProcName}
            comm.Parameters.AddRange(retObj.SQLParameters.ToArray)
            da.SelectCommand = comm


            ' BeginLoadData and EndLoadData suspend notifications and constraint checks while Fill
            ' loads the rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()


            Dim rowCount As Integer = dt.Rows.Count

            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the first
            ' 500 rows are kept. If MaxRows is Nothing, the comparison yields Nothing, which If
            ' treats as False, so nothing is cut.
            If rowCount > retObj.MaxRows Then

              retObj.IsMaxRows = True
              dt = dt.AsEnumerable.Take(retObj.MaxRows.Value).CopyToDataTable

            End If

            retObj.MasterData = dt
            ' The item is cached before Finalise, so the cached object and the returned one are
            ' the same instance. If Fill throws, this line is skipped and nothing is cached.
            CacheItemList.Add(retObj)

            'do the main cache related - this sprocs call to this database being slow is good enough to cover everything as we are talking about micro second differentials between expiry as opposed to data retrieval etc
            retObj.Finalise(compositeUserName, id, Nothing, Nothing, Nothing, False)


          Catch ex As SqlException
            ' SQL errors and other exceptions go into different argument positions of Finalise.
            retObj.Finalise(compositeUserName, id, Nothing, Nothing, ex, False)
          Catch ex As Exception
            retObj.Finalise(compositeUserName, id, Nothing, ex, Nothing, False)
          Finally
            ' The connection is closed and the adapter disposed whether or not the query
            ' succeeded.
            If dal IsNot Nothing Then dal.CloseConn() 'Ensures DB Connection closed
            dal.Dispose() 'Dispose DataAccessLayer Object also
            da.Dispose()
          End Try

          ' A failed query returns here, skipping the max-rows handler and ApplyLinq.
          If Not retObj.Success Then Return retObj

        End If

        ' The handler runs for both cached and fresh items that were truncated.
        If retObj.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(retObj)
        End If

        Return retObj.ApplyLinq(WebUID)

      Finally
        ' Runs on every exit, including the early returns made before the hourglass was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Saves or Updates TaxReturn_NonUSEmployment Table by Primary Key - TaxReturnID
    ''' </summary>
    ''' <param name="TaxReturnID">Int (null=if new)</param>
    ''' <param name="NonUSEmploymentYNAnswerID">Int</param>
    ''' <param name="WebUID">Int</param>
    ''' <param name="NonUSEmploymentStockOptionFileYNAnswerID">Int</param>
    ''' <param name="NonUSEmploymentStockOptionYNAnswerID">Int</param>
    Public Function [Save](TaxReturnID As Integer?, NonUSEmploymentYNAnswerID As Integer?, WebUID As Integer?, NonUSEmploymentStockOptionFileYNAnswerID As Integer?, NonUSEmploymentStockOptionYNAnswerID As Integer?, Optional ClientID As Int32? = Nothing) As ProcResult

      ' These parameters are passed to the save procedure in the order they are added.
      Dim SQLParameters As New List(Of SqlParameter)
      Dim compositeUserName As String = Nothing
      ' A missing TaxReturnID means an insert. The procedure then returns the new key through the
      ' InputOutput parameter.
      Dim isUpdate As Boolean = TaxReturnID.HasValue
      ' This default is replaced by the user's HASCHANGELOG flag when a WebUID is given.
      Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' InputOutput lets the procedure write the saved or new key back into this parameter,
        ' which is read after ExecuteNonQuery.
        SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
        SQLParameters.Add(ParameterHelper.CreateParameter("NonUSEmploymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSEmploymentYNAnswerID))
        SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
        SQLParameters.Add(ParameterHelper.CreateParameter("NonUSEmploymentStockOptionFileYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSEmploymentStockOptionFileYNAnswerID))
        SQLParameters.Add(ParameterHelper.CreateParameter("NonUSEmploymentStockOptionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSEmploymentStockOptionYNAnswerID))

        Dim result As New ProcResult With {.ProcName = "usp_SaveTaxReturn_NonUSEmployment", .RootName = "TaxReturn_NonUSEmployment", .Parameters = SQLParameters, .ProcType = ProcType.SAVE}

        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        End If

        If WebUID.HasValue Then

          Dim r As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not r.Success Then
            result.Finalise(compositeUserName, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          compositeUserName = r.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          hasChangeLog = r.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' The role is checked for full access against the fixed value 561. A failed call or an
          ' empty result stops the save with an error.
          r = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, r.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not r.Success Then
            result.Finalise(compositeUserName, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          If GeneralHelpers.IsEmpty(r.Data) Then
            result.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

          ' Row security is checked for the given ClientID. An empty result means the user cannot
          ' edit this client's data.
          r = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not r.Success Then
            result.Finalise(compositeUserName, Nothing, r.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          If GeneralHelpers.IsEmpty(r.Data) Then
            result.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If

        End If

        ' The hourglass is shown only after every security check has passed. The outer Finally
        ' hides it.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim changeLog As New ChangeLogHelper(isUpdate, False, False)
        Dim oldData As CacheItem = Nothing
        Dim parentID As Integer? = Nothing
        Dim parentName As String = Nothing
        Dim oldTaxReturnID As Integer?
        Dim oldNonUSEmploymentYNAnswerID As Integer?
        Dim oldNonUSEmploymentStockOptionFileYNAnswerID As Integer?
        Dim oldNonUSEmploymentStockOptionYNAnswerID As Integer?

        If hasChangeLog Then

          If isUpdate Then

            ' Old values come through the data layer's Get, so they may be served from cache
            ' rather than read fresh.
            oldData = RENNONOR.DataLayer.TaxReturn_NonUSEmployment.Get(TaxReturnID, WebUID)
            If Not oldData.Success Then
              result.Finalise(Nothing, Nothing, oldData.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            End If

            ' If no row is found, the old values stay Nothing, and each new value is compared
            ' against Nothing.
            If GeneralHelpers.IsNotEmpty(oldData.Data) Then

              oldTaxReturnID = oldData.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSEmployment.Fields.TAXRETURNID)
              oldNonUSEmploymentYNAnswerID = oldData.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTYNANSWERID)
              oldNonUSEmploymentStockOptionFileYNAnswerID = oldData.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONFILEYNANSWERID)
              oldNonUSEmploymentStockOptionYNAnswerID = oldData.Data.Rows(0).Field(Of Integer?)(TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONYNANSWERID)

            End If

          End If

          changeLog.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
          ' Each YNAnswer ID, new and old, is looked up for its YNANSWERNAME display text.
          ' SafeRows with ?. gives Nothing when no row exists, so a missing answer yields no text
          ' instead of an error.
          changeLog.Compare("Non-US Employment Income?", NonUSEmploymentYNAnswerID, oldNonUSEmploymentYNAnswerID, If(NonUSEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldNonUSEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldNonUSEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          changeLog.Compare("Non-US Equity-based Compensation Statements?", NonUSEmploymentStockOptionFileYNAnswerID, oldNonUSEmploymentStockOptionFileYNAnswerID, If(NonUSEmploymentStockOptionFileYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSEmploymentStockOptionFileYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldNonUSEmploymentStockOptionFileYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldNonUSEmploymentStockOptionFileYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
          changeLog.Compare("Non-US Equity-based Compensation Received?", NonUSEmploymentStockOptionYNAnswerID, oldNonUSEmploymentStockOptionYNAnswerID, If(NonUSEmploymentStockOptionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSEmploymentStockOptionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(oldNonUSEmploymentStockOptionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, oldNonUSEmploymentStockOptionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

        End If

        Dim dal As New Connection()
        Dim comm As SqlCommand
        Dim id As Long = Date.Now.Ticks

        Try

          If Not dal.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dal.ConnectionError)
          End If

          ' The timeout comes from the SaveTaxReturn_NonUSEmployment silo setting rather than the
          ' read silo.
          comm = New SqlCommand() With {.Connection = dal.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(SilosEnum.SaveTaxReturn_NonUSEmployment), .CommandText = result.ProcName}
          comm.Parameters.AddRange(SQLParameters.ToArray)
          comm.ExecuteNonQuery()

          ' The procedure must set @TaxReturnID. DBNull is turned into an exception so the save is
          ' finalised as failed.
          If comm.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
          result.ReturnValue = CType(comm.Parameters("@TaxReturnID").Value, Integer?)

          ' Outside the web context, a web cache expiry is recorded for this silo.
          If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(SilosEnum.SaveTaxReturn_NonUSEmployment)

          result.Finalise(compositeUserName, id, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          result.Finalise(compositeUserName, id, Nothing, Nothing, ex, False)
        Catch ex As Exception
          result.Finalise(compositeUserName, id, Nothing, ex, Nothing, False)
        Finally

          ' Related cache is expired in Finally, so it is cleared even when the save fails.
          CacheExpiry.ExpireSaveRelatedCache()

          ' The change log is written only after a successful save with changes. Action code 2
          ' means update and 1 means insert. The record's TAXRETURNFULLNAME is read by a fresh Get
          ' using the returned key. parentID and parentName are still Nothing here.
          If hasChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then
            RENNONOR.DataLayer.ChangeLog.Save(, If(isUpdate, 2, 1), changeLog.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_NonUSEmployment.Get(result.ReturnValue, WebUID).Data, 0)?.Field(Of String)(TaxReturn_NonUSEmployment.Fields.TAXRETURNFULLNAME), parentID, parentName, ChangeLogTablesEnum.TaxReturn_NonUSEmployment, WebUID)
          End If

          If dal IsNot Nothing Then dal.CloseConn() 'Ensures DB Connection closed
          dal.Dispose() 'Dispose DataAccessLayer Object also

        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

End Namespace
