' Reads and saves the dependent-expense answer on a tax return through stored procedures, keeping
' read results in an in-memory cache shared by every call on one API instance. Get checks the web
' user, removes expired entries, reuses a cached item with the same TaxReturnID or queries the
' database and caches the result, then returns a copy filtered by row security. Save checks the
' user, their role and their row permissions, runs the save procedure, clears related cache and,
' when change logging is on, records field differences against the stored values. Both methods
' report failure through Finalise on the result object rather than by throwing.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxReturn_DependentExpense
Public Class API

    ''' <summary>
    ''' Connection details used by both Get and Save to open database connections.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials


    ''' <summary>
    ''' Thread-safe bag of cached results; Get adds fresh query results here and removes expired
    ''' ones on each call.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_DependentExpense"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitting WebUID skips user checks and filtering, but is refused when row security is on.
    ''' </summary>
    Public Overloads Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim SecurityCompositeUsername As String = Nothing
        Dim resultItem As New CacheItem(TaxReturnID)
        resultItem.ProcName = "usp_GetTaxReturn_DependentExpense"
        resultItem.RootName = "TaxReturn_DependentExpense"
        resultItem.RootDisplayName = "TDO"

        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' With row security on, an anonymous read ends here without touching the cache or
            ' database.
            If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return resultItem
            End If

            If WebUID IsNot Nothing Then
                Dim userResult As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If
                ' The user's composite name is passed to every later Finalise call.
                SecurityCompositeUsername = userResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Takes each item out once and puts it back only if it has not expired; looping Count
            ' times visits each item present at the start once.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so the freshest matching entry wins.
            For Each item In From cacheItem In CacheItemList Order By cacheItem.ExpiryDateTime Descending
                If item.IsMaxRows Then
                    ' A truncated item is used only on an exact key match; otherwise it is
                    ' skipped. The general check below applies the same match.
                    If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                        resultItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                If item.TaxReturnID.ExactMatch(TaxReturnID) Then
                    'The current cache item is a superset of the requested data, so select this item
                    resultItem = item
                    Exit For

                End If

            Next
            ' A brand-new CacheItem has no MasterData, so this is true only when no cache entry
            ' matched.
            If resultItem.MasterData Is Nothing Then
                ' Tick count serves as a practically unique ID for the new cache entry.
                resultItem.CacheItemID = DateTime.Now.Ticks
                resultItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_DependentExpense)
                resultItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_DependentExpense)
                resultItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_DependentExpense)

                Dim conn As New Framework.Connection
                Dim sqlCMD As SqlClient.SqlCommand
                Dim sqlDBadapter As New SqlClient.SqlDataAdapter
                Dim rows As New DataTable

                Dim sqlDateTime As Long = DateTime.Now.Ticks

                resultItem.Parameters = resultItem.SQLParameters

                Try
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                    ' A connection failure is turned into an exception so that the catch blocks
                    ' below record it on the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    sqlCMD = New SqlClient.SqlCommand
                    With sqlCMD
                        With sqlCMD
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = resultItem.QueryTimeout
                            .CommandText = resultItem.ProcName
                        End With

                        sqlCMD.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                        sqlDBadapter.SelectCommand = sqlCMD
                        rows.BeginLoadData()
                        sqlDBadapter.Fill(rows)
                        rows.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set.
                        If rows.Rows.Count > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            rows = rows.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable()
                        End If
                        resultItem.MasterData = rows

                        ' The unfiltered result is cached; filtering happens only on the copy
                        ' returned below.
                        CacheItemList.Add(resultItem)

                        resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, Nothing, Nothing, False)

                    End With

                Catch sex As SqlClient.SqlException
                    resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sqlDBadapter.Dispose()
                End Try
                ' Failed queries return unfiltered and unhandled, carrying the error set by
                ' Finalise.
                If Not resultItem.Success Then
                    Return resultItem
                End If
            End If


            ' Runs for cache hits too, whenever the stored item was truncated.
            If resultItem.IsMaxRows Then
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
            End If

            ' Each caller gets its own copy filtered for this user.
            Return resultItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit path, including the early returns.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke

        End Try
    End Function

    ''' <summary>
    ''' ClientID is used only for the row-security check before saving.
    ''' </summary>
    Public Overloads Function Save(TaxReturnID As Integer?, DependentExpenseYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim resultItem As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim SecurityCompositeUsername As String = Nothing
        ' A supplied TaxReturnID means an update; Nothing means an insert, and the procedure
        ' returns the new ID.
        Dim IsUpdate As Boolean = TaxReturnID.HasValue

        Dim HASCHANGELOG As Boolean = Helpers.RENNONOR.HasChangeLog

        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' InputOutput so the procedure can return the ID of the row it saved.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DependentExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, DependentExpenseYNAnswerID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            resultItem = New ProcResult With {.ProcName = "usp_SaveTaxReturn_DependentExpense", .RootName = "TaxReturn_DependentExpense", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

            ' With row security on, a save without a user is refused before any checks or database
            ' work.
            If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return resultItem
            End If

            If WebUID IsNot Nothing Then
                Dim userResult As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If
                SecurityCompositeUsername = userResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                ' The user's own setting replaces the global change-log flag.
                HASCHANGELOG = userResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Role check; an empty result below means the role cannot edit.
                userResult = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

                If Not userResult.Success Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If

                If userResult.Data.IsEmpty Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return resultItem
                End If

                ' Row check for the client; an empty result means this user may not edit its rows.
                userResult = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userResult.Success Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If

                If userResult.Data.IsEmpty Then
                    resultItem.Finalise(SecurityCompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return resultItem
                End If
            End If

            Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            ' Collects field differences; IsUpdate tells it whether old values exist.
            Dim changeLog As New Helpers.ChangeLogHelper(IsUpdate)

            Dim CurrentRecord As CacheItem = Nothing
            Dim ParentID As Integer? = Nothing
            Dim ParentName As String = Nothing
            Dim SavedTaxReturnID As Integer? = Nothing
            Dim SavedDependentExpenseYNAnswerID As Integer? = Nothing

            ' For an update, the stored values are read first so that they can be compared with
            ' the new ones.
            If HASCHANGELOG Then
                If IsUpdate Then
                    ' Goes through the shared data layer, so this read may be served from the
                    ' cache.
                    CurrentRecord = Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.Get(TaxReturnID, WebUID)

                    If Not CurrentRecord.Success Then
                        resultItem.Finalise(Nothing, Nothing, CurrentRecord.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return resultItem
                    End If

                    ' If the record is not found, the saved values stay Nothing and every field
                    ' counts as new.
                    If CurrentRecord.Data.IsNotEmpty Then
                        SavedTaxReturnID = CurrentRecord.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        SavedDependentExpenseYNAnswerID = CurrentRecord.Data.Rows(0).Field(Of Integer?)(Fields.DEPENDENTEXPENSEYNANSWERID)
                    End If

                End If

                changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, SavedTaxReturnID)
                ' Answer IDs are turned into their display names for the log text; an ID with no
                ' matching row gives Nothing.
                changeLog.Compare(Of Integer?)("Child Care Expenses?", DependentExpenseYNAnswerID, SavedDependentExpenseYNAnswerID, If(DependentExpenseYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, DependentExpenseYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(SavedDependentExpenseYNAnswerID.HasValue, Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, SavedDependentExpenseYNAnswerID, , WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing))
            End If

            Dim conn As New Framework.Connection
            Dim sqlCMD As SqlClient.SqlCommand
            Dim sqlDateTime As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                sqlCMD = New SqlClient.SqlCommand
                With sqlCMD
                    With sqlCMD
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_DependentExpense)
                        .CommandText = resultItem.ProcName
                    End With

                    sqlCMD.Parameters.AddRange(parameters.ToArray)

                    sqlCMD.ExecuteNonQuery()

                    ' A null output ID is raised as an error and ends up in the catch below as a
                    ' failed save.
                    If sqlCMD.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception($"No value was returned for TaxReturnID")
                    Else
                        resultItem.ReturnValue = DirectCast(sqlCMD.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    ' Outside the web host, a cache-expiry record is saved for this procedure.
                    If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_DependentExpense)

                    resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, Nothing, Nothing, False)
                End With

            Catch sex As SqlClient.SqlException
                resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, Nothing, sex, False)
            Catch ex As Exception
                resultItem.Finalise(SecurityCompositeUsername, sqlDateTime, Nothing, ex, Nothing, False)
            Finally
                ' Runs even when the save fails, so related cached reads are cleared either way.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The log is written only after a successful save that changed something.
                If HASCHANGELOG AndAlso resultItem.Success AndAlso changeLog.HasChanges Then
                    Dim SavedTaxReturn As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.Get(resultItem.ReturnValue, WebUID)
                    ' ReturnValue is the new ID on insert, so the record name is read back after
                    ' saving; ParentID and ParentName stay Nothing here.
                    Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, Constants.Enums.ChangeType.UPDATE, Constants.Enums.ChangeType.INSERT), changeLog.ChangeText, resultItem.ReturnValue, SavedTaxReturn.Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn_DependentExpense.Fields.TAXRETURNFULLNAME), ParentID, ParentName, Constants.Enums.DBChangeLogKey.TaxReturn_DependentExpense, WebUID)
                End If

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try


            Return resultItem

        Finally
            ' Hides the busy indicator on every exit, including the early security returns.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke

        End Try
    End Function


End Class
End Namespace
