' Reads and saves tax return type to tax period links through stored procedures, keeping fetched
' results in a list of cache items shared by all calls on the instance. Get resolves the caller's
' security group from WebUID, drops expired items, and reuses the newest matching cached item or
' queries the database. It caps the rows at a configured limit and then filters them by IsActive
' through ApplyLinq. Save runs the save procedure, reads back the output ID and always clears the
' list held at RENNONOR.DataLayer.TaxReturnTypeTaxPeriod, so later Get calls reload.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnTypeTaxPeriod
Public Class API

    ''' <summary>
    ''' This list is shared by all calls on this instance. CacheExpiry clears the list of the
    ''' instance at RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturnTypeTaxPeriod"

    ''' <summary>
    ''' Supplies server, database and login for every connection opened by Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Default property, so api(id) works; it is True only when exactly one cached item has that
    ''' ID, and two items with the same ID give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim count As Integer = ( _
                From item As CacheItem In Me.CacheItemList _
                Where item.CacheItemID = id _
            ).Count()

            Return count = 1
        End Get
    End Property

    Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal TaxReturnTypeID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        Dim res As New CacheItem(IsActive, TaxReturnTypeID)

        With res
            .ProcName = "usp_GetTaxReturnTypeTaxPeriod"
            .RootName = "TaxReturnTypeTaxPeriod"
            .RootDisplayName = "TaxReturnTypeTaxPeriod"

            Dim securityGroup As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now()

            Try
                ' With row security on, a call without WebUID gets an empty finalised result and
                ' touches neither cache nor database.
                If RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
                    .Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return res
                End If

                If WebUID.HasValue Then
                    Dim getUserRes As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)

                    If getUserRes.Success = False Then
                        .Finalise(securityGroup, Nothing, getUserRes.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return res
                    End If

                    ' The composite user name of the first user row becomes the security group
                    ' passed to every Finalise below.
                    securityGroup = getUserRes.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Count is read once, and the default BlockingCollection is a FIFO queue, so each
                ' item is taken once and re-added at the back only if it has not yet expired.
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then Me.CacheItemList.Add(taken)
                Next

                For Each cachedItem As CacheItem In From item As CacheItem In Me.CacheItemList Order By item.ExpiryDateTime Descending ' Descending order is needed when fetching from Cache. We need the most recent item, not the first in the list!

                        ' A truncated item is reused only for an identical request, because
                        ' filtering an incomplete row set for a narrower request would drop rows
                        ' the database would return.
                        If cachedItem.IsMaxRows Then
                            If GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) = False Then Continue For
                            If GeneralHelpers.ExactMatch(cachedItem.TaxReturnTypeID, TaxReturnTypeID) = False Then Continue For

                            res = cachedItem

                            Exit For
                        End If


                        ' An item fetched with IsActive False serves either IsActive value, since
                        ' ApplyLinq narrows it later; e.g. cached (False, 5) serves a request
                        ' (True, 5), but cached (True, 5) does not serve (False, 5).
                        If cachedItem.IsActive = False OrElse cachedItem.IsActive = IsActive Then
                            If GeneralHelpers.ExactMatch(cachedItem.TaxReturnTypeID, TaxReturnTypeID) Then
                                res = cachedItem

                                Exit For
                            End If
                        End If

                Next  ' For Each

                ' MasterData is still Nothing only when no cached item matched, so res is the
                ' fresh item built above.
                If res.MasterData Is Nothing Then
                    ' The creation time in ticks becomes the ID that CacheExists looks up.
                    res.CacheItemID = Date.Now().Ticks()
                    res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturnTypeTaxPeriod)
                    res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturnTypeTaxPeriod)

                    res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturnTypeTaxPeriod)

                    Dim cn As New Connection()
                    Dim adapter As New SqlDataAdapter()
                    Dim resultTable As New DataTable()

                    Dim command As SqlCommand

                    Dim startTime As Long = Date.Now.Ticks
                    res.Parameters = res.SQLParameters

                    Try
                        'Start the hour-glass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is rethrown so the general catch below finalises it with
                        ' the connection error.
                        If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(cn.ConnectionError)
                        End If

                        command = New SqlCommand()

                        With command
                            .Connection = cn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = res.QueryTimeout
                            .CommandText = res.ProcName
                            .Parameters.AddRange(res.SQLParameters.ToArray())
                        End With

                        adapter.SelectCommand = command

                        resultTable.BeginLoadData()
                        adapter.Fill(resultTable)
                        resultTable.EndLoadData()

                        Dim rowCount As Integer = resultTable.Rows.Count

                        ' E.g. MaxRows 500 and 520 rows keep the first 500 and flag IsMaxRows; if
                        ' MaxRows is Nothing the comparison yields Nothing, which If treats as
                        ' False, so nothing is cut.
                        If rowCount > res.MaxRows Then
                            res.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable().Take(res.MaxRows.Value).CopyToDataTable()
                        End If

                        res.MasterData = resultTable

                        ' Only a successfully filled result enters the cache; a failed query
                        ' leaves the list unchanged.
                        Me.CacheItemList.Add(res)

                        res.Finalise(securityGroup, startTime, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SQL errors go in the fifth Finalise argument, all other errors in the
                        ' fourth.
                        res.Finalise(securityGroup, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        res.Finalise(securityGroup, startTime, Nothing, ex, Nothing, False)
                    Finally
                        If cn Is Nothing = False Then cn.CloseConn()
                        cn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed query is returned as is, without ApplyLinq filtering.
                    If res.Success = False Then Return res
                End If

                ' Runs for cache hits as well, since a reused truncated item keeps its IsMaxRows
                ' flag.
                If res.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(res)

                ' ApplyLinq builds a new item with a copied or cloned table, so callers never
                ' receive the cached DataTable itself.
                Return res.ApplyLinq( _
                    IsActive _
                )
            Finally
                ' Runs on every exit, including the early returns for security checks.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End With  ' Res
    End Function

    ''' <summary>
    ''' Saves one link through usp_SaveTaxReturnTypeTaxPeriod and returns a ProcResult whose
    ''' ReturnValue is the row ID read from the input-output parameter.
    ''' </summary>
    Public Function [Save]( _
        ByVal IsActive As Boolean, _
        ByVal TaxPeriodID As Integer?, _
        ByVal TaxReturnTypeID As Integer?, _
        ByVal TaxReturnTypeTaxPeriodID As Integer? _
    ) As ProcResult

        Dim sqlParameters As New List(Of SqlParameter)
        Dim res As ProcResult
        Dim securityGroup As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            'Create the parameters
            sqlParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxPeriodID", SqlDbType.Int, ParameterDirection.Input, TaxPeriodID))
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnTypeTaxPeriodID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnTypeTaxPeriodID))

            'Create the ProcResult
            res = New ProcResult() With { _
                .ProcName = "usp_SaveTaxReturnTypeTaxPeriod", _
                .RootName = "TaxReturnTypeTaxPeriod", _
                .Parameters = sqlParameters, _
                .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE _
            }

            'Start the hour-glass
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim cn As New Connection()
            Dim command As SqlCommand
            Dim startTime As Long = Date.Now.Ticks()

            Try
                If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(cn.ConnectionError)
                End If

                command = New SqlCommand()

                With command
                    .Connection = cn.Conn
                    .CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the save procedure's own settings, not from a cache
                    ' item.
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturnTypeTaxPeriod)
                    .CommandText = res.ProcName
                    .Parameters.AddRange(sqlParameters.ToArray())

                    .ExecuteNonQuery()
                End With

                ' The parameter is looked up with an @ prefix; a DBNull output becomes an
                ' exception that the general catch finalises.
                If command.Parameters("@TaxReturnTypeTaxPeriodID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnTypeTaxPeriodID")
                Else
                    res.ReturnValue = DirectCast(command.Parameters("@TaxReturnTypeTaxPeriodID").Value, Integer?)
                End If

                ' Only outside the web application is a cache expiry recorded through
                ' DBWebCacheExpiry.
                If RENNONOR.IsWeb = False Then
                    Call RENNONOR.DataLayer.DBWebCacheExpiry.[Save](17165)
                End If

                res.Finalise(securityGroup, startTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                res.Finalise(securityGroup, startTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                res.Finalise(securityGroup, startTime, Nothing, ex, Nothing, False)
            Finally
                ' Clearing in Finally means the cache is emptied even when the save fails.
                CacheExpiry.ExpireSaveRelatedCache()
                If cn Is Nothing = False Then cn.CloseConn()
                cn.Dispose()
            End Try
        Finally
            'Stop the hour-glass
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return res
    End Function

End Class  ' API
End Namespace
