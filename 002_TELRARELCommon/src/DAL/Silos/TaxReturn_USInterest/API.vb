' Reads and saves the US interest answers of a tax return through stored procedures, with an
' in-memory cache for reads. Get checks row security and the web user, drops expired entries, and
' reuses the newest cached result whose TaxReturnID matches; otherwise it runs
' usp_GetTaxReturn_USInterest, caps and caches the rows, and then filters them for the web user
' through ApplyLinq. Save checks user, role and row permissions, captures prior values for the
' change log, runs usp_SaveTaxReturn_USInterest, expires related caches and logs changes on
' success. Both stamp RENNONOR.LastActivityDateTime and hide the DAL hourglass on exit.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USInterest

    Public Class API

        #Region "Properties"

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every call on this instance; Get both adds to it and prunes it, and
        ''' BlockingCollection allows concurrent Add and TryTake from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USInterest"

        #End Region

        #Region "Constructors"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        #End Region

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this ID; IDs come from
                ' Date.Now.Ticks when an item is first loaded.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        #Region "Public Methods"

        #Region "CRUD Methods"

        Public Function [Get](
                Optional ByVal TaxReturnID As Integer? = Nothing,
                Optional ByVal WebUID As Integer? = Nothing
            ) As CacheItem

            ' Starts as an empty item carrying the key and proc name. It is replaced if a cached
            ' item matches, and otherwise its MasterData stays Nothing, which is how the later
            ' check decides whether to query.
            Dim ret As New CacheItem(
                TaxReturnID:=TaxReturnID
            ) With {
                .ProcName = "usp_GetTaxReturn_USInterest",
                .RootName = "TaxReturn_USInterest",
                .RootDisplayName = "TDO"
            }

            Dim DBUsername As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without WebUID is finalised at once with the last
                ' flag set, and no data is read.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ret
                ElseIf WebUID.HasValue Then
                    Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserResult.Success Then
                        ret.Finalise(DBUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ret
                    End If
                    ' The first user row supplies the composite database user name that Finalise
                    ' records.
                    DBUsername = dbUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Housekeeping remove expired cache
                For n = 1 To CacheItemList.Count
                    ' Each pass takes one item and re-adds it only if it has not expired. Because
                    ' BlockingCollection is backed by a queue by default, Count passes cycle each
                    ' item once. Example: three items with one expired leaves two.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Noting that cacheitemlist can change while the loop is still running
                'An ordinary for/next loop for will not be able to deal with this - instead you need a foreach

                'The only purpose of foreach is to ensure that we get a fresh cache item the moment it becomes available while the loop is running
                'The orderby descending means that the latest cache will be encountered first

                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)
                    ' Both branches take the first item whose TaxReturnID matches by
                    ' GeneralHelpers.ExactMatch, so under the newest-expiry ordering the freshest
                    ' matching entry wins.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            'This will apply linq on selecting from the cache if the cache is a max rows cache
                            ret = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            ret = item
                            Exit For
                        End If
                    End If

                Next

                ' MasterData is still Nothing only when no cached item matched, so the database is
                ' queried.
                If ret.MasterData Is Nothing Then

                    ' Ticks give the new entry an ID that CacheExists can look up.
                    ret.CacheItemID = Date.Now.Ticks
                    ' The timeout, expiry minutes and row cap all come from the data layer
                    ' settings for this procedure.
                    ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USInterest)
                    ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USInterest)
                    ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USInterest)

                    Using conn As New DAL.Framework.Connection

                        Dim cmd As SqlClient.SqlCommand
                        Dim da As New SqlClient.SqlDataAdapter
                        Dim dt As New DataTable

                        Dim startTime As Long = Date.Now.Ticks
                        ret.Parameters = ret.SQLParameters

                        Try

                            ' The hourglass is shown only on the query path; the outer Finally
                            ' hides it on every exit, including cache hits and early permission
                            ' returns.
                            RENNONOR.ShowDALHourGlass?.Invoke

                            ' A failed open becomes an exception, so the generic catch finalises
                            ' the item with the connection error.
                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                            cmd = New SqlClient.SqlCommand() _
                                With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = ret.QueryTimeout,
                                .CommandText = ret.ProcName
                            }

                            cmd.Parameters.AddRange(ret.SQLParameters.ToArray)

                            da.SelectCommand = cmd
                            ' BeginLoadData suspends constraint checks and index updates during
                            ' Fill, and EndLoadData restores them.
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            'set cache to max rows if max row count is exceeded
                            If dt.Rows.Count > ret.MaxRows Then
                                ' Example: with MaxRows 500 and 730 rows returned, IsMaxRows
                                ' becomes True and only the first 500 rows are kept. If MaxRows is
                                ' Nothing, the lifted comparison yields Nothing, which If treats
                                ' as False, so no rows are cut.
                                ret.IsMaxRows = True
                                dt = (From row In dt
                                      Take ret.MaxRows.Value).CopyToDataTable
                            End If

                            ret.MasterData = dt
                            ' Only a successful fill reaches this line, so failed loads are never
                            ' added to the cache.
                            Me.CacheItemList.Add(ret)
                            ret.Finalise(DBUsername, startTime, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            ' SQL errors and other errors go to different Finalise arguments;
                            ' either way the connection is closed and the adapter disposed.
                            ret.Finalise(DBUsername, startTime, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            ret.Finalise(DBUsername, startTime, Nothing, ex, Nothing, False)
                        Finally
                            conn.CloseConn()
                            da.Dispose()
                        End Try

                    End Using

                    ' A failed load returns with no data, skipping both the max-rows handler and
                    ' ApplyLinq.
                    If Not ret.Success Then Return ret

                End If

                ' The handler runs for a capped item whether it came from the cache or from a
                ' fresh load.
                If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)

                ' Filtering for the web user happens on every call, after the cache lookup, so one
                ' cached item serves users with different client rights.
                Return ret.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

        ''' <summary>
        ''' Saves one row and returns a ProcResult whose ReturnValue is the TaxReturnID written;
        ''' permission failures and caught errors are reported through Finalise on that result.
        ''' </summary>
        Public Function Save(
                TaxReturnID As Integer?,
                USInterestYNAnswerID As Integer?,
                USInterestForm1099AnswerTypeID As Integer?,
                Optional WebUID As Integer? = Nothing,
                Optional ClientID As Integer? = Nothing
            ) As DAL.Framework.ProcResult

            Dim params As New List(Of SqlClient.SqlParameter)

            Dim DBUsername As String = Nothing
            ' No TaxReturnID means an insert: the InputOutput parameter sends Nothing, and the ID
            ' is read back after the call.
            Dim isUpdate As Boolean = TaxReturnID.HasValue
            ' Default comes from RENNONOR. It is replaced by the user's own HASCHANGELOG flag when
            ' WebUID is given.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' The ID is InputOutput so it can be read back as @TaxReturnID. ClientID is never
                ' sent to the procedure; it serves only the row security check.
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("USInterestYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USInterestYNAnswerID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("USInterestForm1099AnswerTypeID", SqlDbType.Int, ParameterDirection.Input, USInterestForm1099AnswerTypeID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim ret As New DAL.Framework.ProcResult() With {
                    .ProcName = "usp_SaveTaxReturn_USInterest",
                    .RootName = "TaxReturn_USInterest",
                    .Parameters = params,
                    .ProcType = DAL.Constants.Enums.ProcType.SAVE
                }

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ret
                ElseIf WebUID.HasValue Then
                    Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserResult.Success Then
                        ret.Finalise(DBUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return ret
                    Else
                        DBUsername = dbUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        hasChangeLog = dbUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                        ' The role check uses the user's USERROLEID; an empty result means no full
                        ' access, and the save is refused.
                        Dim roleResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                        If Not roleResult.Success Then
                            ret.Finalise(DBUsername, Nothing, roleResult.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return ret
                        ElseIf GeneralHelpers.IsEmpty(roleResult.Data) Then
                            ret.Finalise(DBUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                            Return ret
                        End If
                        ' Row security for ClientID must return at least one row, or the save is
                        ' refused.
                        Dim rowResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                        If Not rowResult.Success Then
                            ret.Finalise(DBUsername, Nothing, rowResult.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return ret
                        ElseIf GeneralHelpers.IsEmpty(rowResult.Data) Then
                            ret.Finalise(DBUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                            Return ret
                        End If
                    End If
                End If

                RENNONOR.ShowDALHourGlass?.Invoke

                ' Collects differences between the new and prior values, which become the change
                ' log text.
                Dim safeChangeLog = New DAL.Helpers.ChangeLogHelper(isUpdate, False, False)

                'Prior values for change log
                Dim prior_TaxReturn_USInterest As CacheItem = Nothing
                Dim prior_ClientID As Integer? = Nothing
                Dim prior_TaxReturnName As String = Nothing
                Dim prior_TaxReturnID As Integer? = Nothing
                Dim prior_USInterestYNAnswerID As Integer? = Nothing
                Dim prior_USInterestForm1099AnswerTypeID As Integer? = Nothing
                ' Prior values are read through the data layer's Get before the write, so the log
                ' compares against what was stored. On an insert they stay Nothing.
                If hasChangeLog Then
                    If isUpdate Then
                        prior_TaxReturn_USInterest = RENNONOR.DataLayer.TaxReturn_USInterest.Get(TaxReturnID, WebUID)
                        If Not prior_TaxReturn_USInterest.Success Then
                            ret.Finalise(Nothing, Nothing, prior_TaxReturn_USInterest.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return ret
                        ElseIf GeneralHelpers.IsNotEmpty(prior_TaxReturn_USInterest.Data) Then

                            prior_TaxReturnID = prior_TaxReturn_USInterest.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            prior_USInterestYNAnswerID = prior_TaxReturn_USInterest.Data.Rows(0).Field(Of Integer?)(Fields.USINTERESTYNANSWERID)
                            prior_USInterestForm1099AnswerTypeID = prior_TaxReturn_USInterest.Data.Rows(0).Field(Of Integer?)(Fields.USINTERESTFORM1099ANSWERTYPEID)
                        End If
                    End If
                    ' The answer fields are logged with display names looked up by ID for both the
                    ' new and the prior value; a lookup is skipped when its ID is Nothing.
                    safeChangeLog.Compare("TaxReturnID", TaxReturnID, prior_TaxReturnID, Nothing, Nothing, False)
                    safeChangeLog.Compare("US Bank Interest Earned?", USInterestYNAnswerID, prior_USInterestYNAnswerID, If(USInterestYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, USInterestYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(prior_USInterestYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, prior_USInterestYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                    safeChangeLog.Compare("Form 1099-INT for any account?", USInterestForm1099AnswerTypeID, prior_USInterestForm1099AnswerTypeID, If(USInterestForm1099AnswerTypeID.HasValue, RENNONOR.DataLayer.Form1099AnswerType.Get(USInterestForm1099AnswerTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Form1099AnswerType.Fields.FORM1099ANSWERNAME), Nothing), If(prior_USInterestForm1099AnswerTypeID.HasValue, RENNONOR.DataLayer.Form1099AnswerType.Get(prior_USInterestForm1099AnswerTypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(Form1099AnswerType.Fields.FORM1099ANSWERNAME), Nothing), False)
                End If

                Using conn As New DAL.Framework.Connection

                    Dim cmd As SqlClient.SqlCommand
                    Dim startTime As Long = Date.Now.Ticks

                    Try

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlClient.SqlCommand() _
                            With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USInterest),
                            .CommandText = ret.ProcName
                        }

                        cmd.Parameters.AddRange(params.ToArray)
                        cmd.ExecuteNonQuery()

                        ' A DBNull output means no ID came back; throwing sends this to the
                        ' generic catch, so the result is marked failed.
                        If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                        ret.ReturnValue = cmd.Parameters("@TaxReturnID").Value

                        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USInterest)

                        ret.Finalise(DBUsername, startTime, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlClient.SqlException
                        ret.Finalise(DBUsername, startTime, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        ret.Finalise(DBUsername, startTime, Nothing, ex, Nothing, False)
                    Finally
                        ' This runs after success or failure alike, so related cached reads are
                        ' expired even when the save failed.
                        CacheExpiry.ExpireSaveRelatedCache()

                        'Change Log Handling
                        If hasChangeLog AndAlso ret.Success AndAlso safeChangeLog.HasChanges Then
                            ' Only a successful save with real changes is logged. The current row
                            ' is read back to get TAXRETURNFULLNAME, and the action code passed
                            ' depends on isUpdate.
                            Dim curr_TaxReturn_USInterest = RENNONOR.DataLayer.TaxReturn_USInterest.Get(ret.ReturnValue, WebUID)
                            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), safeChangeLog.ChangeText, ret.ReturnValue, curr_TaxReturn_USInterest.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), prior_ClientID, prior_TaxReturnName, Constants.Enums.DBChangeLogKey.TaxReturn_USInterest, WebUID, Nothing, Nothing)
                        End If

                        conn.CloseConn()
                    End Try

                End Using

                Return ret

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

        #End Region

        #End Region

    End Class

End Namespace
