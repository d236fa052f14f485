' Reads and saves tax return type to income type links, with the reads cached in memory. Get may
' require a user id when row security is on and fetches that user's security name. It then evicts
' expired entries and looks for a cached entry whose filters suit the request; only if none fits
' does it run the procedure, cut the rows to a limit and cache the table. Every successful result,
' cached or fresh, passes through ApplyLinq with the requested IsActive. Save runs the save
' procedure and, in its Finally, empties this silo's own cache, so the next Get always queries the
' database.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnTypeIncomeType
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturnTypeIncomeType"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsActive and TaxReturnTypeID are the filters stored on the item and compared during cache
    ''' lookup; WebUID is used only for row security.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False, Optional TaxReturnTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' The filters go into the new item so that, once cached, later calls can compare against
        ' them.
        Dim resultItem As New CacheItem(IsActive, TaxReturnTypeID)
        resultItem.ProcName = "usp_GetTaxReturnTypeIncomeType"

        resultItem.RootName = "TaxReturnTypeIncomeType"
        resultItem.RootDisplayName = "TaxReturnTypeIncomeType"

        Dim strSecureName As String = Nothing

        ' Set the last activity date
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without WebUID is finalised with its last flag set and
            ' returned at once, before any cache or database access.
            If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return resultItem
            End If

            ' The security result's first row gives the composite user name passed to every later
            ' Finalise. A successful result with no rows makes Rows(0) throw, and that exception
            ' leaves Get, since this Try has no Catch.
            If WebUID.HasValue Then
                ' Get the corresponding row-based security clauses for the user.
                Dim cItem = RENNONOR.DataLayer.DBUser_DALSecurity _
                    .Get(WebUID)
                ' Check whether a serious error occured when retrieving the row-based security
                If Not cItem.Success Then
                    ' The security lookup's extended error message is carried into this result,
                    ' and no query runs.
                    resultItem.Finalise(strSecureName, Nothing, cItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return resultItem
                End If
                ' Get the security parm(s) applicable for this user.
                strSecureName = cItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Expire any cache entries that exceeded their lifetime
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each entry present when the loop starts is taken once; only entries whose expiry
                ' is still in the future are put back.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Get (if available) the latest, non-expired cache entry for the filters provided
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated entry may lack rows, so it is reused only when both filters pass
                ' ExactMatch against the request.
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) OrElse Not GeneralHelpers.ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) Then
                        Continue For
                    End If
                    resultItem = item
                    Exit For
                Else
                    ' An untruncated entry is reused when its IsActive is False or equal to the
                    ' request, and its TaxReturnTypeID passes ExactMatch. For example, a cached
                    ' (False, 5) serves a request for (True, 5) and ApplyLinq then receives True,
                    ' but a cached (True, 5) does not serve (False, 5).
                    If (Not item.IsActive) OrElse item.IsActive = IsActive Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) Then
                            resultItem = item
                            Exit For
                        End If
                    End If
                End If
            Next


            ' Still Nothing only when no cached entry fitted, so the fresh item built from the
            ' filters is used.
            If resultItem.MasterData Is Nothing Then

                ' The current tick count becomes the entry's id, which the CacheExists indexer
                ' looks up.
                resultItem.CacheItemID = DateTime.Now.Ticks
                resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturnTypeIncomeType)
                resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturnTypeIncomeType)
                resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturnTypeIncomeType)
                Dim dbFramework As New Connection
                Dim dbCommand As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' SQLParameters returns an empty list, so the procedure gets no filter arguments;
                ' the filters act only through the cache match and ApplyLinq.
                resultItem.Parameters = resultItem.SQLParameters

                Try
                    ' Show the HourGlass (if configured to do so)
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Execute the SP
                    If Not dbFramework.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password) Then

                        ' A failed open becomes a general exception with ConnectionError as its
                        ' message, handled by the second Catch below.
                        Throw New Exception(dbFramework.ConnectionError)
                    End If

                    dbCommand = New SqlCommand With {
                        .Connection = dbFramework.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultItem.QueryTimeout,
                        .CommandText = resultItem.ProcName
                    }
                    dbCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = dbCommand
                    resultTable.BeginLoadData()
                    dataAdapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    Dim count As Integer = resultTable.Rows.Count
                    ' The table is cut only when it exceeds the limit, e.g. MaxRows 200 and 250
                    ' rows keeps 200 and flags IsMaxRows, which triggers the strict match rule on
                    ' later lookups.
                    If count > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
                    End If
                    resultItem.MasterData = resultTable
                    ' The entry is cached before Finalise, and only once the fill and any cut have
                    ' succeeded.
                    CacheItemList.Add(resultItem)

                    resultItem.Finalise(strSecureName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    resultItem.Finalise(strSecureName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    resultItem.Finalise(strSecureName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on every path, so the connection and adapter are released even after an
                    ' error.
                    dbFramework?.CloseConn()
                    dbFramework.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' A failed fetch returns here without reaching the max-rows handler or ApplyLinq.
                If Not resultItem.Success Then Return resultItem
            End If

            If resultItem.IsMaxRows Then
                ' Also fires for a truncated entry served from the cache, because IsMaxRows is
                ' kept on the entry.
                RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
            End If
            ' Both cached and fresh items pass through ApplyLinq with the requested IsActive.
            Return resultItem.ApplyLinq(IsActive)
        Finally
            ' Hide the HourGlass (if configured to do so)
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

    ''' <summary>
    ''' TaxReturnTypeIncomeTypeID is passed both in and out, and the procedure's output becomes
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(IncomeTypeID As Integer?, IsActive As Boolean, TaxReturnTypeID As Integer?, TaxReturnTypeIncomeTypeID As Integer?) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim strSecureName As String = Nothing

        ' Set the last activity date
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            params.Add(ParameterHelper.CreateParameter("IncomeTypeID", SqlDbType.Int, ParameterDirection.Input, IncomeTypeID))
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            params.Add(ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))
            ' The read-back below looks up '@TaxReturnTypeIncomeTypeID', so the name this helper
            ' produces must match that.
            params.Add(ParameterHelper.CreateParameter("TaxReturnTypeIncomeTypeID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnTypeIncomeTypeID))
            Dim result As New ProcResult With {
                .ProcName = "usp_SaveTaxReturnTypeIncomeType",
                .RootName = "TaxReturnTypeIncomeType",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Show the HourGlass (if configured to do so)
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Execute the SP
            Dim dbFramework As New Connection
            Dim dbCommand As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not dbFramework.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password) Then

                    Throw New Exception(dbFramework.ConnectionError)
                End If

                dbCommand = New SqlCommand With {
                    .Connection = dbFramework.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturnTypeIncomeType),
                    .CommandText = result.ProcName
                }
                dbCommand.Parameters.AddRange(params.ToArray)
                dbCommand.ExecuteNonQuery()

                ' A null output is treated as a failure, caught below as a general error.
                If dbCommand.Parameters("@TaxReturnTypeIncomeTypeID").Value Is DBNull.Value Then _
                    Throw New Exception("No value was returned for TaxReturnTypeIncomeTypeID")
                result.ReturnValue = dbCommand.Parameters("@TaxReturnTypeIncomeTypeID").Value

                ' The expiry record is written only outside the web, and only after a successful
                ' execute.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturnTypeIncomeType)
                result.Finalise(strSecureName, startTicks,,,, False)

            Catch ex As SqlException
                result.Finalise(strSecureName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(strSecureName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' This sits in Finally, so this silo's cache is emptied even when the save failed,
                ' and the next Get refetches.
                CacheExpiry.ExpireSaveRelatedCache()
                dbFramework?.CloseConn()
                dbFramework.Dispose()
            End Try
            Return result

        Finally
            ' Hide the HourGlass (if configured to do so)
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
