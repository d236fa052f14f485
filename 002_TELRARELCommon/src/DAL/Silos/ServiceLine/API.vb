Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ServiceLine

    Public Class API
        ''' <summary>
        ''' Used for every connection opened by Get and Save; set once in the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Storage"
        ''' <summary>
        ''' Items stay until they expire or the list is cleared.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Silos.ServiceLine.CacheItem) = New Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Silos.ServiceLine.CacheItem)
        Friend Property CacheName As String = "ServiceLine"

        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the ID; none or duplicates give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Create/Destroy"
        Public Sub New(appDbCredentials As AppDBCredentials)
            'Establish parameters
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Specific DAL methods"
        ''' <summary>
        ''' Get a list of serviceLine
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function [Get](Optional HasOffice As Boolean = False) As CacheItem
            'Create return object
            Dim result As New CacheItem(HasOffice)

            'Static settings
            result.ProcName = "usp_GetServiceLine"
            result.RootName = "ServiceLine"
            result.RootDisplayName = "ServiceLine"

            'Variables
            Dim startCode As String = Nothing

            ' Recorded on every call, cache hits included.
            RENNONOR.LastActivityDateTime = Date.Now()
            ' The outer Finally hides the hour glass on every exit, including cache hits where it
            ' was never shown.
            Try

                'Destroy expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As TELRAREL.Common.DAL.Silos.ServiceLine.CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'See if there is already a cached version
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated item lacks the rows past MaxRows, so it is reused only for an
                    ' exactly matching HasOffice.
                    If cachedItem.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(cachedItem.HasOffice, HasOffice) = True Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        ' A complete item loaded with HasOffice False serves either request,
                        ' because ApplyLinq filters it afterwards.
                        If cachedItem.HasOffice = False OrElse (cachedItem.HasOffice = HasOffice) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If

                Next

                'Proceed accordingly
                If result.MasterData Is Nothing Then

                    'Create a CacheItem ID
                    result.CacheItemID = Date.Now.Ticks

                    'Determine db settings
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceLine)
                    ' 17800 is the same key passed for the query timeout above; keep all three in
                    ' step.
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceLine)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceLine)

                    'Variables
                    Dim connector As New Connection
                    Dim sqlCo As SqlCommand
                    Dim sqlDa As New SqlDataAdapter
                    Dim sqlDt As New DataTable
                    'The startCode will be passed back and forth between this entity and it's calling parents (to ensure the original line of code in the original entity is reported in the log when no results are returned)
                    Dim startTicks As Long = Date.Now.Ticks

                    'Establish parameters
                    result.Parameters = result.SQLParameters

                    ' Failures are recorded through Finalise rather than thrown, and leave the
                    ' cache untouched.
                    Try
                        'Show the windows hour glass??
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Log on to the App database
                        If connector.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connector.ConnectionError)

                        'Set up sql command
                        sqlCo = New SqlCommand
                        sqlCo.Connection = connector.Conn
                        sqlCo.CommandType = CommandType.StoredProcedure
                        sqlCo.CommandTimeout = result.QueryTimeout
                        sqlCo.CommandText = result.ProcName
                        sqlCo.Parameters.AddRange(result.SQLParameters.ToArray)

                        'Call the proc
                        sqlDa.SelectCommand = sqlCo

                        ' Suspends constraint checks and index upkeep during Fill; EndLoadData
                        ' re-checks and can throw ConstraintException, which the general Catch
                        ' records.
                        sqlDt.BeginLoadData()
                        sqlDa.Fill(sqlDt)
                        sqlDt.EndLoadData()

                        'Turn rows to max rows if necessary
                        If sqlDt.Rows.Count > result.MaxRows Then
                            ' Example: 12,500 rows with MaxRows 10,000 keep the first 10,000 in
                            ' proc order and flag the item. If MaxRows is 0, Take yields nothing
                            ' and CopyToDataTable throws.
                            result.IsMaxRows = True
                            sqlDt = sqlDt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        'Pass back the datatable
                        result.MasterData = sqlDt


                        'Set datetimes etc
                        CacheItemList.Add(result)
                        result.Finalise(startCode, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        'The procedure will have logged any database errors
                        result.Finalise(startCode, startTicks, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        'The procedure will have logged any database errors
                        result.Finalise(startCode, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If Not connector Is Nothing Then connector.CloseConn()
                        connector.Dispose()
                        sqlDa.Dispose()
                    End Try

                    'Leave if an exception occured
                    If Not result.Success Then Return result

                End If

                'Show message if the results were limited (and result was not cached)?
                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                'Result returned
                Return result.ApplyLinq(HasOffice)

            Finally
                'Show the windows hour glass??
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Save
        ''' </summary>
        ''' <param name="InHouseKPIDays"></param>
        ''' <param name="ServiceLineID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Save(InHouseKPIDays As Integer?, ServiceLineID As Integer?) As ProcResult

            'Parameters
            Dim prmArray As New List(Of SqlParameter)

            'Variables
            Dim startCode As String = Nothing

            ' Recorded before the save runs, whether or not it succeeds.
            RENNONOR.LastActivityDateTime = Date.Now()
            Try

                prmArray.Add(Helpers.ParameterHelper.CreateParameter("InHouseKPIDays", SqlDbType.Int, ParameterDirection.Input, InHouseKPIDays)) 'Size Length Precision Scale
                ' InputOutput: the proc writes back the saved row's ID, and DBNull there is
                ' treated as a failure.
                prmArray.Add(Helpers.ParameterHelper.CreateParameter("ServiceLineID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceLineID)) 'Size Length Precision Scale

                'Create result object
                Dim result As New ProcResult
                result.ProcName = "usp_SaveServiceLine"
                result.RootName = "ServiceLine"
                result.Parameters = prmArray
                result.ProcType = Constants.Enums.ProcType.SAVE

                'Show the windows hour glass??
                RENNONOR.ShowDALHourGlass?.Invoke()

                'Declarations
                Dim connector As New Connection
                Dim sqlCo As SqlCommand
                'The startCode will be passed back and forth between this entity and it's calling parents (to ensure the original line of code in the original entity is reported in the log when no results are returned)
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    'Log on to the App database
                    If connector.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connector.ConnectionError)

                    'Set up sql command
                    sqlCo = New SqlCommand
                    sqlCo.Connection = connector.Conn
                    sqlCo.CommandType = CommandType.StoredProcedure
                    ' 17864 is also the key passed to DBWebCacheExpiry.Save below.
                    sqlCo.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceLine)
                    sqlCo.CommandText = result.ProcName
                    sqlCo.Parameters.AddRange(prmArray.ToArray)

                    'Call the proc
                    sqlCo.ExecuteNonQuery()

                    'Assign output parameters
                    If sqlCo.Parameters("@ServiceLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ServiceLineID")
                    result.ReturnValue = DirectCast(sqlCo.Parameters("@ServiceLineID").Value, Integer?)

                    'Update the web cache expiry if not a web service call
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveServiceLine)

                    'Set datetimes etc
                    result.Finalise(startCode, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    'The procedure will have logged any database errors
                    result.Finalise(startCode, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    'The procedure will have logged any database errors
                    result.Finalise(startCode, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs in Finally, so related caches are cleared even when the save fails, and
                    ' before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Not connector Is Nothing Then connector.CloseConn()
                    connector.Dispose()
                End Try

                'Result returned
                Return result

            Finally
                'Show the windows hour glass??
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

    End Class

End Namespace
