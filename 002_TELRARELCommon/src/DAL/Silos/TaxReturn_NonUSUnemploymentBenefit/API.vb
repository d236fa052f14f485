' Reads and saves the non-US unemployment benefit answer of a tax return through stored
' procedures, using the credentials given to the constructor. Get first applies the row security
' and user checks and purges expired entries from the shared CacheItemList. It then reuses a live
' entry with the same TaxReturnID, or else loads one from the database and caches it, and returns
' the ApplyLinq result for the caller's WebUID. Save runs user, role and row security checks,
' collects old values for the change log and calls the save procedure. It then reads back the key,
' expires related caches and writes the change log. Both methods report their outcome through
' Finalise and hide the hourglass on every exit.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_NonUSUnemploymentBenefit

#Region " API "

    '----------------------------------------------------------------------------------------------------------------------------
    ' Class : API
    '----------------------------------------------------------------------------------------------------------------------------
    Public Class API

#Region " Public Variables "

        ''' <summary>
        ''' Server, database, user name and password from here open every connection in both Get and
        ''' Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Internal Properties "

        '****p* API/CacheItemList
        ' FUNCTION
        '   Declares the local property
        '******
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        '****p* API/CacheName
        ' FUNCTION
        '   Declares the local property
        '******
        Friend Property CacheName As String = "TaxReturn_NonUSUnemploymentBenefit"

#End Region

#Region " Public Properties "

        '****p* API/CacheExists
        ' FUNCTION
        '   Cache exists indexer, which interrogates the cachItemList to find a particular, non-expired cache item.
        ' NOTES
        '   The caller needs to pass the caller's cacheID and the ID of the cached item
        '******
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries this ID; CacheItemID values are set from
                ' DateTime ticks when an item is loaded.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        '****m* API/API.New
        ' FUNCTION
        '   Constructor for the API
        '******
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Get Methods "

        '****m* API/Get
        ' FUNCTION
        '   Public method (by default) selects 1 or more rows from the database and returns a DataTable in a cacheItem.
        ' NOTE
        '   When executed on the APP server this method caches the return value
        ' INPUTS
        '   * TaxReturnID - Is the ID of the TaxReturnID to Get 
        '   * WebUID - Is the ID of the web user running this method
        ' RESULT
        '   The cacheItem containing the DataTable
        '******
        Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem

            ' Starts as a blank item seeded with TaxReturnID; it is replaced by a cached entry if
            ' one matches, otherwise it is filled from the database.
            Dim getCacheItem As New CacheItem(TaxReturnID)
            getCacheItem.ProcName = "usp_GetTaxReturn_NonUSUnemploymentBenefit"
            getCacheItem.RootName = "TaxReturn_NonUSUnemploymentBenefit"
            getCacheItem.RootDisplayName = "TDO"
            Dim transactionUser As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

#Region " Row Security Check "

                ' With row security on, a call without a WebUID is finalised with the last flag
                ' set to True and returned before any user lookup or query.
                If Helpers.RENNONOR.IsRowSecurity Then
                    If Not WebUID.HasValue Then
                        getCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return getCacheItem
                    End If
                End If

#End Region

                If WebUID.HasValue Then
                    ' A failed user lookup ends the call with that lookup's error; on success the
                    ' first row's COMPOSITEUSERNAME becomes the transaction user passed to
                    ' Finalise.
                    Dim dbUserCacheItem As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserCacheItem.Success Then
                        getCacheItem.Finalise(transactionUser, Nothing, dbUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return getCacheItem
                    End If
                    transactionUser = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

#Region " Clear out the expired cache items "

                ' The loop bound is read once, so each item present at the start is taken exactly
                ' once and re-added only if its expiry is still in the future. With the
                ' collection's default queue order, re-added items go to the back and are not
                ' taken again.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

#End Region

#Region " Locate the first cacheitem matching this request by looping through the current cache items in 'expiry date descending order' "
                ' Entries are checked from the latest expiry down, and in both branches an item is
                ' chosen only when ExactMatch holds for its TaxReturnID; the first such item wins.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If Not Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        ' From here the method works on the shared cached instance, so the
                        ' MasterData check below skips the database.
                        getCacheItem = item
                        Exit For
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            getCacheItem = item
                            Exit For
                        End If
                    End If
                Next

#End Region

                'NOTE: If a cached copy doesn't exist then try to populate it from the database
                If getCacheItem.MasterData Is Nothing Then
                    ' Only reached when nothing matched. The new item gets a tick-based ID, and
                    ' its timeout, cache lifetime and row cap are all read for this procedure.
                    getCacheItem.CacheItemID = DateTime.Now.Ticks
                    getCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSUnemploymentBenefit)
                    getCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSUnemploymentBenefit)
                    getCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSUnemploymentBenefit)

#Region " Initialise connection, command and dataAdapter "

                    Dim dbConnection As New Framework.Connection
                    Dim sqlCmd As SqlCommand

                    Dim sqlAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable

                    ' Start tick for timing the query; Finalise receives it on success and on both
                    ' failure paths.
                    Dim SQLTimer As Long = DateTime.Now.Ticks
                    getCacheItem.Parameters = getCacheItem.SQLParameters

#End Region

                    Try
                        ' The hourglass callback is optional (?.Invoke); the outer Finally hides
                        ' it on every exit, including early returns.
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                        ' A False from OpenConn is turned into an exception carrying
                        ' ConnectionError, so it is reported through the general Catch.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                        sqlCmd = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = getCacheItem.QueryTimeout, .CommandText = getCacheItem.ProcName}
                        sqlCmd.Parameters.AddRange(getCacheItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCmd
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints while Fill loads the rows.
                        sqlDataTable.BeginLoadData()
                        sqlAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        ' Rows beyond MaxRows are dropped and the item is flagged. For example,
                        ' with MaxRows 500 and 620 rows returned, only the first 500 are kept and
                        ' IsMaxRows becomes True.
                        If sqlDataTable.Rows.Count > getCacheItem.MaxRows Then
                            getCacheItem.IsMaxRows = True
                            sqlDataTable = sqlDataTable.AsEnumerable.Take(getCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' The item is added to the cache only after a successful fill, so a failed
                        ' load leaves nothing cached and the next call queries again.
                        getCacheItem.MasterData = sqlDataTable

                        'NOTE: Add the new cacheItem into the cacheItemList.
                        CacheItemList.Add(getCacheItem)

                        getCacheItem.Finalise(transactionUser, SQLTimer, Nothing, Nothing, Nothing, False)

                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors go in the fifth Finalise argument and other exceptions in the
                        ' fourth, so the result keeps the two kinds apart.
                        getCacheItem.Finalise(transactionUser, SQLTimer, Nothing, Nothing, ex, False)
                        Exit Try

                    Catch ex As Exception
                        getCacheItem.Finalise(transactionUser, SQLTimer, Nothing, ex, Nothing, False)
                        Exit Try

                    Finally

                        ' Runs on success and failure alike, so the connection and adapter are
                        ' always released before the result is examined.
                        If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                        dbConnection.Dispose()

                        sqlAdapter.Dispose()

                    End Try

                    ' A failed load returns its error result directly and never reaches the
                    ' max-rows handler or ApplyLinq.
                    If Not getCacheItem.Success Then Return getCacheItem

                End If

                ' Fires for both fresh and cached items that hit the row cap, so the host can warn
                ' the user the data is truncated.
                If getCacheItem.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(getCacheItem)

                ' On both the cache-hit and fresh-load paths, the caller receives what ApplyLinq
                ' returns for this WebUID.
                Return getCacheItem.ApplyLinq(WebUID)

            Finally
                Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function

#End Region

#Region " Save Methods "

        '****m* API/Save
        ' FUNCTION
        '   Public method saves TaxReturn_NonUSUnemploymentBenefit and returns a procresult which includes the primary keys for the entire TDO.
        ' NOTES
        '   Executes a cache busting system.Task to clear down the TDO cache or any caches directly related to this TDO.
        ' INPUTS
        '   * TaxReturnID - Is the ID of the TaxReturnID
        '   * NonUSUnemploymentBenefitYNAnswerID - Is the ID of the NonUSUnemploymentBenefitYNAnswerID
        '   * WebUID - Is the ID of the web user running this method
        '   * ClientID - Is the ID used to determine the client related to this transaction
        ' RESULT
        '   Is the procresult
        '******
        Public Function Save(TaxReturnID As Nullable(Of Integer), NonUSUnemploymentBenefitYNAnswerID As Nullable(Of Integer), WebUID As Nullable(Of Integer), Optional ClientID As Nullable(Of Integer) = Nothing) As Framework.ProcResult

            Dim parameterList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim transactionUser As String = Nothing
            ' A supplied TaxReturnID means an edit. This drives the change-log helper and the
            ' action code written to the change log (2 for edit, 1 for new).
            Dim isEditMode As Boolean = TaxReturnID.HasValue
            ' The global setting applies only when no WebUID is given; otherwise the user's own
            ' HASCHANGELOG value replaces it below.
            Dim hasChangeLogSetting As Boolean = Helpers.RENNONOR.HasChangeLog
            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Dim saveProcResult As Framework.ProcResult
            Try

                ' TaxReturnID is InputOutput so the procedure can hand back the key, which is read
                ' after ExecuteNonQuery.
                parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("NonUSUnemploymentBenefitYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSUnemploymentBenefitYNAnswerID))
                parameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

#Region " Procresult "

                saveProcResult = New Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_NonUSUnemploymentBenefit", .RootName = "TaxReturn_NonUSUnemploymentBenefit", .Parameters = parameterList, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

#End Region

#Region " Row Security Check "

                ' Same short-circuit as Get: with row security on and no WebUID, the result is
                ' finalised with the last flag True and nothing is saved.
                If Helpers.RENNONOR.IsRowSecurity Then
                    If Not WebUID.HasValue Then
                        saveProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return saveProcResult
                    End If
                End If

#End Region

#Region " Transaction User And Authorisation Check "

                If WebUID.HasValue Then

                    Dim dbUserCacheItem As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserCacheItem.Success Then
                        saveProcResult.Finalise(transactionUser, Nothing, dbUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveProcResult
                    End If
                    transactionUser = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    hasChangeLogSetting = dbUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

#Region " Role Security "

                    ' The role check uses the user's USERROLEID; a failed call returns its error,
                    ' and an empty result means the role lacks edit permission.
                    Dim roleCacheItem As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                    If Not roleCacheItem.Success Then
                        saveProcResult.Finalise(transactionUser, Nothing, roleCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveProcResult
                    End If

                    If Helpers.GeneralHelpers.IsEmpty(roleCacheItem.Data) Then
                        saveProcResult.Finalise(transactionUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return saveProcResult
                    End If

#End Region

#Region " Row Security "

                    ' Row security is checked against the supplied ClientID; an empty result
                    ' refuses the save with a permission message.
                    Dim rowSecurityCacheItem As Framework.CacheItem = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not rowSecurityCacheItem.Success Then
                        saveProcResult.Finalise(transactionUser, Nothing, rowSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveProcResult
                    End If

                    If Helpers.GeneralHelpers.IsEmpty(rowSecurityCacheItem.Data) Then
                        saveProcResult.Finalise(transactionUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return saveProcResult
                    End If

#End Region

                End If

#End Region

                ' Shown only after all checks pass, but the outer Finally hides it on every exit,
                ' early returns included.
                Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                Dim changelogHelper As New DAL.Helpers.ChangeLogHelper(isEditMode, False, False)

#Region " Get Old Data "

                Dim data As CacheItem = Nothing
                Dim clientCompanyID As Nullable(Of Integer) = Nothing
                Dim trustName As String = Nothing
                Dim [oldTaxReturnID] As Nullable(Of Integer) = Nothing
                Dim [oldNonUSUnemploymentBenefitYNAnswerID] As Nullable(Of Integer) = Nothing

                ' Old values are read only when change logging is on and this is an edit; for a
                ' new record they stay Nothing and are compared against the new values as such.
                If hasChangeLogSetting Then
                    If (isEditMode) Then
                        data = Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.Get(TaxReturnID, WebUID)
                        If Not data.Success Then
                            saveProcResult.Finalise(Nothing, Nothing, data.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return saveProcResult
                        End If

                        If Helpers.GeneralHelpers.IsNotEmpty(data.Data) Then
                            [oldTaxReturnID] = data.Data.Rows(0).Field(Of Nullable(Of Integer))(Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.TAXRETURNID)
                            [oldNonUSUnemploymentBenefitYNAnswerID] = data.Data.Rows(0).Field(Of Nullable(Of Integer))(Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.NONUSUNEMPLOYMENTBENEFITYNANSWERID)
                        End If
                    End If

                    changelogHelper.Compare(Of Nullable(Of Integer))("TaxReturnID", TaxReturnID, [oldTaxReturnID], Nothing, Nothing, False)
                    ' Display names for the new and old answer IDs come from YNAnswer lookups;
                    ' SafeRows with ?. yields Nothing when no row is found.
                    changelogHelper.Compare(Of Nullable(Of Integer))("Received Non-US Unemployment Benefit?", NonUSUnemploymentBenefitYNAnswerID, [oldNonUSUnemploymentBenefitYNAnswerID], If([NonUSUnemploymentBenefitYNAnswerID].HasValue, Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, NonUSUnemploymentBenefitYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If([oldNonUSUnemploymentBenefitYNAnswerID].HasValue, Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, [oldNonUSUnemploymentBenefitYNAnswerID], False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
                End If

#End Region

#Region " Set up connection and command object "

                Dim dbConnection As New Framework.Connection
                Dim sqlCmd As SqlCommand

                Dim SQLTimer As Long = DateTime.Now.Ticks
#End Region

                Try
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    sqlCmd = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSUnemploymentBenefit), .CommandText = saveProcResult.ProcName}
                    sqlCmd.Parameters.AddRange(parameterList.ToArray)

                    ' A DBNull in the output parameter means the procedure produced no key;
                    ' throwing sends this to the general Catch, so the result is a failure.
                    sqlCmd.ExecuteNonQuery()

                    If sqlCmd.Parameters("@TaxReturnID").Value Is System.DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        saveProcResult.ReturnValue = sqlCmd.Parameters("@TaxReturnID").Value
                    End If

                    ' Only non-web hosts record a cache expiry for this procedure through
                    ' DBWebCacheExpiry.
                    If Not Helpers.RENNONOR.IsWeb Then
                        Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_NonUSUnemploymentBenefit)

                    End If

                    saveProcResult.Finalise(transactionUser, SQLTimer, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    saveProcResult.Finalise(transactionUser, SQLTimer, Nothing, Nothing, ex, False)
                    Exit Try

                Catch ex As Exception
                    saveProcResult.Finalise(transactionUser, SQLTimer, Nothing, ex, Nothing, False)
                    Exit Try

                Finally
                    ' Related caches are expired in the Finally, so they are cleared whether or
                    ' not the save succeeded.
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' A change-log entry is written only for a successful save with detected
                    ' changes. The saved row is re-read via the returned key so its
                    ' TAXRETURNFULLNAME can be logged.
                    If hasChangeLogSetting AndAlso saveProcResult.Success AndAlso changelogHelper.HasChanges Then
                        Dim trustCacheItem As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.Get([TaxReturnID]:=saveProcResult.ReturnValue, [WebUID]:=WebUID)
                        Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isEditMode, 2, 1), changelogHelper.ChangeText, saveProcResult.ReturnValue, Helpers.GeneralHelpers.SafeRows(trustCacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), clientCompanyID, trustName, Constants.Enums.DBChangeLogKey.TaxReturn_NonUSUnemploymentBenefit, WebUID, Nothing, Nothing)
                    End If

                    ' The connection is closed and disposed after the change-log work, on every
                    ' path through the inner Try.
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()

                End Try

                Return saveProcResult

            Finally
                Helpers.RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

#End Region

    End Class

#End Region

End Namespace
