' Reads and saves the US employment income answers of a tax return through stored procedures, and
' keeps read results in an in-memory cache shared by all calls on one API instance. Get checks row
' security, purges expired entries and reuses a cached result whose TaxReturnID matches. If none
' matches, it runs the query, caps and caches the rows, and returns a per-user copy made by
' ApplyLinq. Save runs the user, role and row security checks and can snapshot the current record
' for a change log. It then executes the save procedure, expires related caches and writes the
' change log entry.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Imports System.ComponentModel

Namespace DAL.Silos.TaxReturn_USEmploymentIncome
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Collection of earlier query results shared by all calls on this instance. With the default
    ''' constructor a BlockingCollection is backed by a FIFO queue, and the purge loop in Get relies
    ''' on that to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_USEmploymentIncome"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; no match and duplicates both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Function [Get](
        Optional TaxReturnID As Integer? = Nothing,
        Optional WebUID As Integer? = Nothing
    ) As CacheItem

        ' Starts as a fresh, empty item and is replaced below if a cached item matches. A
        ' MasterData of Nothing is what later triggers the database query.
        Dim LocalCacheItem As CacheItem = New CacheItem(TaxReturnID)
        LocalCacheItem.ProcName = "usp_GetTaxReturn_USEmploymentIncome"
        LocalCacheItem.RootName = "TaxReturn_USEmploymentIncome"
        LocalCacheItem.RootDisplayName = "TDO"

        Dim cuser As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without a WebUID is refused before any lookup or query;
            ' the outer Finally still runs.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                LocalCacheItem.Finalise(loggedinuser:=Nothing, queryExecutionTime:=Nothing, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=True)
                Return LocalCacheItem
            End If

            If WebUID.HasValue Then
                ' A failed user lookup is returned as the result with the lookup's error message.
                ' On success, the first row's composite user name is passed to every later
                ' Finalise.
                Dim user As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not user.Success Then
                    LocalCacheItem.Finalise(loggedinuser:=cuser, rowSecurityErrorMessage:=user.ExtendedErrorMessage, queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return LocalCacheItem
                End If
                cuser = user.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Remove expired cache
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop bound is read once, so each item present at the start is taken once and
                ' put back only if its ExpiryDateTime is still in the future.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Return cached record if available; otherwise cache and return record
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                ' Entries are tried from the latest ExpiryDateTime down. The first whose
                ' TaxReturnID passes GeneralHelpers.ExactMatch becomes the result, and the
                ' database query is then skipped.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        LocalCacheItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        LocalCacheItem = item
                        Exit For
                    End If
                End If
            Next

            If LocalCacheItem.MasterData Is Nothing Then

                ' The current time in ticks serves as the cache item's ID. Timeout, expiry minutes
                ' and the row cap come from this procedure's own settings.
                LocalCacheItem.CacheItemID = DateTime.Now.Ticks
                LocalCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentIncome)
                LocalCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentIncome)
                LocalCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USEmploymentIncome)

                Dim c As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim sqlda As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim queryStartTime As Long = DateTime.Now.Ticks
                ' Parameters records what was sent; the command below gets its own fresh list from
                ' SQLParameters.
                LocalCacheItem.Parameters = LocalCacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    ' A failed open is turned into an exception so the general Catch finalises the
                    ' item with the connection error.
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = c.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = LocalCacheItem.QueryTimeout,
                        .CommandText = LocalCacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(LocalCacheItem.SQLParameters.ToArray)
                    sqlda.SelectCommand = cmd

                    ' BeginLoadData suspends constraint checks and index upkeep during Fill, and
                    ' EndLoadData turns them back on once all rows are in.
                    dt.BeginLoadData()
                    sqlda.Fill(dt)
                    dt.EndLoadData()

                    Dim totalRows As Integer = dt.Rows.Count
                    ' Results above the cap are cut to the first MaxRows rows and flagged.
                    ' Example: with MaxRows 1000 and 1500 rows returned, 1000 rows are kept and
                    ' IsMaxRows is True.
                    If totalRows > LocalCacheItem.MaxRows Then
                        LocalCacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(LocalCacheItem.MaxRows).CopyToDataTable
                    End If

                    LocalCacheItem.MasterData = dt

                    ' Only a fully filled result reaches the cache; an exception while opening or
                    ' filling skips this Add.
                    CacheItemList.Add(LocalCacheItem)

                    LocalCacheItem.Finalise(loggedinuser:=cuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)

                Catch s As SqlClient.SqlException
                    LocalCacheItem.Finalise(loggedinuser:=cuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=s, isSecurityError:=False)
                Catch ex As Exception
                    LocalCacheItem.Finalise(loggedinuser:=cuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=ex, sqlException:=Nothing, isSecurityError:=False)
                Finally
                    ' Runs on success and failure alike and releases the connection and the
                    ' adapter before the success check.
                    If Not c Is Nothing Then
                        c.CloseConn()
                    End If
                    c.Dispose()
                    sqlda.Dispose()
                End Try

                ' A failed query returns this item directly, without row filtering, carrying the
                ' error set by Finalise.
                If Not LocalCacheItem.Success Then Return LocalCacheItem

            End If

            If LocalCacheItem.IsMaxRows Then
                ' The callback gets the full cached item, not the filtered copy returned below.
                RENNONOR.HandleDALIsMaxRows?.Invoke(LocalCacheItem)
            End If

            ' ApplyLinq returns a new item with its own DataTable, filtered by the user's clients
            ' when WebUID is given, so callers never hold the cached table itself.
            Return LocalCacheItem.ApplyLinq(WebUID:=WebUID)

        Finally
            ' Runs on every exit, including the early security returns where the hourglass was
            ' never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function


    Function Save(
        ByVal TaxReturnID As Integer?,
        ByVal USEmploymentStockOptionYNAnswerID As Integer?,
        ByVal USEmploymentYNAnswerID As Integer?,
        ByVal WebUID As Integer?,
        ByVal USEmploymentStockOptionFileYNAnswerID As Integer?,
        Optional ClientID As Integer? = Nothing
    ) As DAL.Framework.ProcResult

        ' Sent to the save procedure. ClientID is not among them and is used only for the row
        ' security check and the change log.
        Dim parameters As New List(Of SqlClient.SqlParameter)

        Dim currentuser As String = Nothing
        ' True whenever a TaxReturnID is supplied. It sets isEdit on the change log helper,
        ' decides whether the existing record is loaded, and picks ChangeLogTypeID 2 when set or 1
        ' when not.
        Dim isNewRecord As Boolean = TaxReturnID.HasValue
        ' The global change-log setting, replaced by the user's own HASCHANGELOG flag when a
        ' WebUID is given.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Define parameters
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("USEmploymentStockOptionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USEmploymentStockOptionYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("USEmploymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USEmploymentYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("USEmploymentStockOptionFileYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USEmploymentStockOptionFileYNAnswerID))

            ' Carries the procedure name, root and parameters into Finalise, and is what every
            ' path returns, whether refused, failed or saved.
            Dim SaveCacheItem As DAL.Framework.ProcResult = New DAL.Framework.ProcResult With {
                .ProcName = "usp_SaveTaxReturn_USEmploymentIncome",
                .RootName = "TaxReturn_USEmploymentIncome",
                .Parameters = parameters,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE
            }

            ' The same refusal as in Get for a call without a WebUID, made before any security
            ' lookup or database work.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                SaveCacheItem.Finalise(loggedinuser:=Nothing, queryExecutionTime:=Nothing, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=True)
                Return SaveCacheItem
            End If

            If WebUID.HasValue Then
                Dim retVal As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not retVal.Success Then
                    SaveCacheItem.Finalise(loggedinuser:=currentuser, rowSecurityErrorMessage:=retVal.ExtendedErrorMessage, queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return SaveCacheItem
                End If

                ' The user's first row supplies the name used in Finalise, the change-log flag
                ' and, below, the role ID for the permission check.
                currentuser = retVal.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = retVal.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' Role check using the constant 561 and the user's role ID. An empty result
                ' refuses the save with a message.
                retVal = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, retVal.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not retVal.Success Then
                    SaveCacheItem.Finalise(loggedinuser:=currentuser, rowSecurityErrorMessage:=retVal.ExtendedErrorMessage, queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return SaveCacheItem
                End If
                If GeneralHelpers.IsEmpty(retVal.Data) Then
                    SaveCacheItem.Finalise(loggedinuser:=currentuser, rowSecurityErrorMessage:="The current user does not have role security permission to edit this data", queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return SaveCacheItem
                End If

                ' Row security for the target ClientID with add/edit/delete checking; an empty
                ' result again refuses the save.
                retVal = RENNONOR.DataLayer.RowSecurity.Get(ClientID:=ClientID, WebUID:=WebUID, CheckForAddEditDelete:=True, checkClients:=False)
                If Not retVal.Success Then
                    SaveCacheItem.Finalise(loggedinuser:=currentuser, rowSecurityErrorMessage:=retVal.ExtendedErrorMessage, queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return SaveCacheItem
                End If
                If GeneralHelpers.IsEmpty(retVal.Data) Then
                    SaveCacheItem.Finalise(loggedinuser:=currentuser, rowSecurityErrorMessage:="The current user does not have row security permission to edit this data", queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                    Return SaveCacheItem
                End If
            End If

            ' The hourglass is shown only after every security check passes; the outer Finally
            ' hides it on all paths.
            If Not RENNONOR.ShowDALHourGlass Is Nothing Then
                RENNONOR.ShowDALHourGlass.Invoke()
            End If

            ' Collects field-by-field differences, and cl.HasChanges later decides whether a
            ' change log entry is written.
            Dim cl As New DAL.Helpers.ChangeLogHelper(
                isEdit:=isNewRecord,
                isDelete:=False
            )

            Dim ExistingRecord As DAL.Framework.CacheItem = Nothing
            Dim param_TaxReturnID As Integer? = Nothing
            Dim param_USEmploymentStockOptionYNAnswerID As Integer? = Nothing
            Dim param_USEmploymentYNAnswerID As Integer? = Nothing
            Dim param_ClientID As Integer? = ClientID
            Dim param_USEmploymentStockOptionFileYNAnswerID As Integer? = Nothing

            ' Old values are loaded before the save so the comparison sees the record as it was.
            ' Without a TaxReturnID, or with no row found, they stay Nothing.
            If hasChangeLog Then
                If isNewRecord Then
                    ' Goes through the same Get path, so caching, row security and ApplyLinq
                    ' filtering also apply to the old record.
                    ExistingRecord = RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.Get(TaxReturnID:=TaxReturnID, WebUID:=WebUID)
                    If Not ExistingRecord.Success Then
                        SaveCacheItem.Finalise(loggedinuser:=Nothing, rowSecurityErrorMessage:=ExistingRecord.ExtendedErrorMessage, queryExecutionTime:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)
                        Return SaveCacheItem
                    End If

                    If GeneralHelpers.IsNotEmpty(ExistingRecord.Data) Then
                        param_TaxReturnID = ExistingRecord.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.TAXRETURNID)
                        param_USEmploymentStockOptionYNAnswerID = ExistingRecord.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONYNANSWERID)
                        param_USEmploymentYNAnswerID = ExistingRecord.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTYNANSWERID)
                        param_USEmploymentStockOptionFileYNAnswerID = ExistingRecord.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID)
                    End If
                End If

                cl.Compare("TaxReturnID", TaxReturnID, param_TaxReturnID, Nothing, Nothing, False)

                ' Each comparison passes both answer IDs plus their YNAnswer names for readable
                ' change text. A name is looked up only for an ID that has a value, and SafeRows
                ' with ?. gives Nothing when no row comes back.
                cl.Compare("US Employment Stock Options Received?", USEmploymentStockOptionYNAnswerID, param_USEmploymentStockOptionYNAnswerID, If(USEmploymentStockOptionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USEmploymentStockOptionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(param_USEmploymentStockOptionYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, param_USEmploymentStockOptionYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                cl.Compare("US Employment Income?", USEmploymentYNAnswerID, param_USEmploymentYNAnswerID, If(USEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(param_USEmploymentYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, param_USEmploymentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                cl.Compare("US Equity-based Compensation Statements?", USEmploymentStockOptionFileYNAnswerID, param_USEmploymentStockOptionFileYNAnswerID, If(USEmploymentStockOptionFileYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USEmploymentStockOptionFileYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(param_USEmploymentStockOptionFileYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, param_USEmploymentStockOptionFileYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
            End If

            Dim c As New DAL.Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim queryStartTime As Long = DateTime.Now.Ticks
            Try


                If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                ' The timeout comes from the save procedure's own setting, not from the one Get
                ' uses.
                cmd = New SqlClient.SqlCommand With {
                    .Connection = c.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USEmploymentIncome),
                    .CommandText = SaveCacheItem.ProcName
                }

                cmd.Parameters.AddRange(parameters.ToArray)

                cmd.ExecuteNonQuery()

                ' The InputOutput TaxReturnID parameter carries back the saved record's ID. DBNull
                ' there is treated as a failure and lands in the general Catch.
                If cmd.Parameters("@TaxReturnID").Value Is System.DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                SaveCacheItem.ReturnValue = cmd.Parameters("@TaxReturnID").Value

                ' Outside the web host, a cache-expiry entry is saved for this procedure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USEmploymentIncome)

                SaveCacheItem.Finalise(loggedinuser:=currentuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=Nothing, isSecurityError:=False)

            Catch s As SqlClient.SqlException
                SaveCacheItem.Finalise(loggedinuser:=currentuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=Nothing, sqlException:=s, isSecurityError:=False)
            Catch e As Exception
                SaveCacheItem.Finalise(loggedinuser:=currentuser, queryExecutionTime:=queryStartTime, rowSecurityErrorMessage:=Nothing, exception:=e, sqlException:=Nothing, isSecurityError:=False)
            Finally

                ' Related caches are expired in Finally, so this happens even when the save
                ' failed.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The change log is written only after a successful save that changed something.
                ' The record is re-read by its returned ID to get TAXRETURNFULLNAME for ItemName,
                ' and the caller's ClientID is recorded.
                If hasChangeLog AndAlso SaveCacheItem.Success AndAlso cl.HasChanges() Then
                    Dim TaxReturnWobble As Silos.TaxReturn_USEmploymentIncome.CacheItem = RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.Get(TaxReturnID:=SaveCacheItem.ReturnValue, WebUID:=WebUID)
                    RENNONOR.DataLayer.ChangeLog.Save(ChangeLogID:=Nothing,
                        ChangeLogTypeID:=If(isNewRecord, 2, 1),
                        ChangeText:=cl.ChangeText,
                        ItemID:=SaveCacheItem.ReturnValue,
                        ItemName:=GeneralHelpers.SafeRows(TaxReturnWobble.Data, 0)?.Field(Of String)(Silos.TaxReturn_USEmploymentIncome.Fields.TAXRETURNFULLNAME),
                        ClientID:=param_ClientID,
                        ProcRootID:=Constants.Enums.DBChangeLogKey.TaxReturn_USEmploymentIncome,
                        WebUID:=WebUID)
                End If
                ' The connection is released on success and failure alike, after the change-log
                ' work.
                If Not c Is Nothing Then c.CloseConn()
                c.Dispose()
            End Try

            Return SaveCacheItem
        Finally
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
        End Try

    End Function


End Class
End Namespace
