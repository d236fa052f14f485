' Serves the TaxCompany_List result for a tax return from an in-memory cache and runs
' usp_GetTaxCompany_List only when no live cached copy exists. Get first drops expired items from
' the shared BlockingCollection, then takes the newest remaining item whose TaxReturnID matches.
' On a miss it runs the procedure with the timeout, expiry and row limit from RENNONOR.DataLayer,
' trims the result to MaxRows, adds the item to the list and finalises it. The hide-hourglass
' callback runs on every exit, while the show callback runs only before a database query.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCompany_List

    Partial Public Class API

        ''' <summary>
        ''' Used only on a cache miss, to open the connection for the stored procedure.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Each item is the result for one TaxReturnID with its own expiry. BlockingCollection lets
        ''' Get take items out and put them back while other threads also use the list.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxCompany_List"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or newly loaded item. A failed load comes back with Success False and
        ''' is never added to the list, so the next call queries again.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
            ' Starts out carrying only the key and procedure names. It is replaced if a cached
            ' match is found, and its Nothing MasterData is what marks a miss at the check further
            ' down.
            Dim lCacheItem As New CacheItem(TaxReturnID)
            With lCacheItem
                .ProcName = "usp_GetTaxCompany_List"
                .RootName = "TaxCompany_List"
                .RootDisplayName = "TaxCompany_List"

            End With

            Dim lFailureMessage As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                'remove any expired versions of this cache
                For n As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                'find most recent cached version of this cache...
                For Each x As CacheItem In (From item As CacheItem In CacheItemList
                                            Order By item.ExpiryDateTime Descending)
                    ' Both branches run the same ExactMatch test, so a trimmed item is reused just
                    ' like a complete one. Because of the descending order, the first match is the
                    ' one that expires last.
                    If x.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(x.TaxReturnID, TaxReturnID) Then
                            lCacheItem = x
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(x.TaxReturnID, TaxReturnID) Then
                            lCacheItem = x
                            Exit For
                        End If
                    End If
                Next

                ' Items enter the list only with MasterData already set, so Nothing here always
                ' means no cached match was found.
                If lCacheItem.MasterData Is Nothing Then
                    ' The current tick count becomes the ID that CacheExists searches for, and
                    ' CacheExists returns True only if exactly one item has that ID.
                    lCacheItem.CacheItemID = Date.Now.Ticks
                    lCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCompany_List)
                    lCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCompany_List)
                    lCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCompany_List)

                    Dim lConnection As New DAL.Framework.Connection
                    Dim lSQLCommand As Microsoft.Data.SqlClient.SqlCommand
                    Dim lSQLDataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim lDataTable As New DataTable
                    Dim lStartDateTime As Long = Date.Now.Ticks

                    ' This list is stored on the item. The command below reads SQLParameters again
                    ' to get a fresh list, because a SqlParameter can belong to only one command's
                    ' parameter collection.
                    lCacheItem.Parameters = lCacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by returning False. The exception thrown here
                        ' carries ConnectionError into the general catch below, where it is
                        ' finalised as a non-SQL error.
                        If Not lConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(lConnection.ConnectionError)

                        End If
                        lSQLCommand = New Microsoft.Data.SqlClient.SqlCommand
                        With lSQLCommand
                            .Connection = lConnection.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = lCacheItem.QueryTimeout
                            .CommandText = lCacheItem.ProcName

                            .Parameters.AddRange(lCacheItem.SQLParameters.ToArray())
                            lSQLDataAdapter.SelectCommand = lSQLCommand

                            ' BeginLoadData suspends notifications, index upkeep and constraints
                            ' while Fill loads the rows, and EndLoadData turns them back on.
                            lDataTable.BeginLoadData()
                            lSQLDataAdapter.Fill(lDataTable)
                            lDataTable.EndLoadData()

                            ' If MaxRows is Nothing, the comparison yields Nothing and the trim is
                            ' skipped. With MaxRows 500 and 620 rows returned, the first 500 are
                            ' kept and IsMaxRows is set.
                            If lDataTable.Rows.Count > lCacheItem.MaxRows Then
                                'we need to trim back the rows to maxrows
                                lCacheItem.IsMaxRows = True
                                ' A MaxRows of 0 gives an empty sequence here, and CopyToDataTable
                                ' throws on that, which lands in the general catch.
                                lDataTable = lDataTable.AsEnumerable.Take(lCacheItem.MaxRows.Value).CopyToDataTable

                            End If

                            lCacheItem.MasterData = lDataTable

                            ' This line is reached only after Fill succeeds, so only loaded
                            ' results ever enter the cache.
                            CacheItemList.Add(lCacheItem)
                            lCacheItem.Finalise(lFailureMessage, lStartDateTime, Nothing, Nothing, Nothing, False)

                        End With

                    Catch ex As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors and other errors reach Finalise in different argument
                        ' positions.
                        lCacheItem.Finalise(lFailureMessage, lStartDateTime, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        lCacheItem.Finalise(lFailureMessage, lStartDateTime, Nothing, ex, Nothing, False)

                    Finally
                        If Not lConnection Is Nothing Then
                            lConnection.CloseConn()

                        End If
                        lConnection.Dispose()
                        lSQLDataAdapter.Dispose()

                    End Try

                    ' A failed load returns early, which skips the max-rows handler.
                    If Not lCacheItem.Success Then
                        Return lCacheItem

                    End If

                End If

                ' This runs for cached hits too, so a trimmed result fires the handler on every
                ' call that returns it.
                If lCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(lCacheItem)
                Return lCacheItem

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
