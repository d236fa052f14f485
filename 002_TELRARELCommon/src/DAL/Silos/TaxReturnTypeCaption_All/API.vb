' Caches the rows returned by a stored procedure for tax return type captions, keyed on the filter
' arguments, in a thread-safe collection held by each instance. Get first drops expired items. It
' then looks for a cached item that can answer the request, checking items with later expiry
' first. On a miss it runs the procedure using the credentials given to the constructor, trims the
' rows to a limit, and stores and finalises the item. The chosen item is narrowed with ApplyLinq
' before it is returned, and the hourglass callbacks wrap the work.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeCaption_All
Public Class API

    ''' <summary>
    ''' Used only to open a connection when the cache has no usable item.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    '*********************************************************************
    '
    '                       Property Member Declarations
    '
    '*********************************************************************
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturnTypeCaption_All"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns False both when no item has this ID and when more than one does.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' On a database or connection failure this returns the unfiltered item with Success False, so
    ''' callers must check Success before using MasterData.
    ''' </summary>
    Public Function [Get](
                        Optional TaxReturnTypeCaptionID As Integer? = Nothing,
                        Optional TaxReturnTypeID As Integer? = Nothing,
                        Optional ScreenID As Integer? = Nothing,
                        Optional IsNotExtraLabel As Boolean = False,
                        Optional QuestionID As Nullable(Of Integer) = Nothing,
                        Optional CCHExportQuestionInfoStatusID As Nullable(Of Integer) = Nothing,
                        Optional CCHImportQuestionInfoStatusID As Nullable(Of Integer) = Nothing,
                        Optional CopyQuestionInfoStatusID As Nullable(Of Integer) = Nothing,
                        Optional DBSearchText As String = Nothing,
                        Optional IsNotMasterCaption As Boolean = False) As CacheItem

        ' A fresh item built from the request is the default result; MasterData stays Nothing
        ' unless a cached match replaces it, and that Nothing is what triggers the database fetch
        ' below.
        Dim cacheItem As New CacheItem(TaxReturnTypeCaptionID, TaxReturnTypeID, ScreenID, IsNotExtraLabel, QuestionID,
                                       CCHExportQuestionInfoStatusID, CCHImportQuestionInfoStatusID, CopyQuestionInfoStatusID, DBSearchText, IsNotMasterCaption)

        cacheItem.ProcName = "usp_GetTaxReturnTypeCaption_All"
        cacheItem.RootName = "TaxReturnTypeCaption_All"
        cacheItem.RootDisplayName = "TaxReturnTypeCaption_All"

        Dim sqlExceptionMessage As String = Nothing

        ' Recorded on every call, whether or not the database is reached.
        Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Only items expiring after now are put back, so one expiring exactly now counts as expired.
            For n = 1 To CacheItemList.Count
                ' TryTake removes an item and each live one is added back, so each item present at
                ' the start is checked once. For example, with three items and one expired, two
                ' remain.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' sort the cache descending. We'll return the first matching cacheItem because SPROC returns rows in most optimal order.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                'If a more restrictive match on maxRows Throw away the old Cache Item and make a new one
                If item.IsMaxRows Then
                    ' A truncated item is reused only for an identical request, because a narrower
                    ' filter could need rows that were cut off. For example, a truncated item with
                    ' ScreenID Nothing is skipped for a request with ScreenID 5.
                    If Not Helpers.GeneralHelpers.ExactMatch(item.TaxReturnTypeCaptionID, TaxReturnTypeCaptionID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.ScreenID, ScreenID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.IsNotExtraLabel, IsNotExtraLabel) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.CCHExportQuestionInfoStatusID, CCHExportQuestionInfoStatusID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.CCHImportQuestionInfoStatusID, CCHImportQuestionInfoStatusID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.CopyQuestionInfoStatusID, CopyQuestionInfoStatusID) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) OrElse
                       Not Helpers.GeneralHelpers.ExactMatch(item.IsNotMasterCaption, IsNotMasterCaption) Then
                        Continue For
                    End If

                    cacheItem = item

                    Exit For
                End If

                'Else not an exact match is it a valid match (is a match with maxRows)?
                If item.TaxReturnTypeCaptionID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.TaxReturnTypeCaptionID, TaxReturnTypeCaptionID) Then
                    ' A complete item serves any request that is at least as narrow. A Nothing ID
                    ' or a False flag on the cached item means it holds every row for that filter,
                    ' and ApplyLinq narrows them later. For example, cached ScreenID Nothing
                    ' matches a request for ScreenID 7.
                    If item.TaxReturnTypeID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) Then
                        If item.ScreenID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.ScreenID, ScreenID) Then
                            If item.IsNotExtraLabel = False OrElse item.IsNotExtraLabel = IsNotExtraLabel Then
                                If item.QuestionID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.QuestionID, QuestionID) Then
                                    If item.CCHExportQuestionInfoStatusID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.CCHExportQuestionInfoStatusID, CCHExportQuestionInfoStatusID) Then
                                        If item.CCHImportQuestionInfoStatusID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.CCHImportQuestionInfoStatusID, CCHImportQuestionInfoStatusID) Then
                                            If item.CopyQuestionInfoStatusID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.CopyQuestionInfoStatusID, CopyQuestionInfoStatusID) Then
                                                ' The search text needs VB string equality with no
                                                ' wildcard case, because ApplyLinq is not passed
                                                ' DBSearchText and cannot narrow by it afterwards.
                                                If item.DBSearchText = DBSearchText Then
                                                    If item.IsNotMasterCaption = False OrElse item.IsNotMasterCaption = IsNotMasterCaption Then
                                                        cacheItem = item
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            'Do we need to fetch from Database
            If cacheItem.MasterData Is Nothing Then

                'Allocate CacheID
                cacheItem.CacheItemID = DateTime.Now.Ticks

                'Allocate Timeout
                cacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_All)

                'Allocate cache time
                cacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_All)

                'Allocate maxRows
                cacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_All)

                'Fetch from DB
                Dim connection As New DAL.Framework.Connection
                Dim Cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' This tick value is passed to Finalise and is separate from CacheItemID.
                Dim id As Long = DateTime.Now.Ticks

                'Populate Stored Proc parameters
                cacheItem.Parameters = cacheItem.SQLParameters        ' add parameters

                Try
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Cmd = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        ' The procedure receives the request's filters, so the stored rows are
                        ' already limited to them.
                        Cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

                        da.SelectCommand = Cmd

                        ' Suspending notifications and constraints during Fill, and restoring them
                        ' afterwards, speeds up loading many rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check for MaxRow breach
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            ' If MaxRows is Nothing the comparison above yields Nothing, which If
                            ' treats as False, so no trimming happens. With 1200 rows and MaxRows
                            ' 1000, the first 1000 are kept and the item is flagged.
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        'successful
                        cacheItem.MasterData = dt
                        ' Only a successful fetch is cached. The failure paths below never add the
                        ' item, so the next call with these filters retries the database.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(sqlExceptionMessage,
                                           id,
                                           Nothing,
                                           Nothing,
                                           Nothing)

                    Else

                        ' A failure to open the connection reaches Finalise through the general
                        ' handler below, as its fourth argument.
                        Throw New Exception(connection.ConnectionError)

                    End If

                Catch dbException As SqlException
                    ' SQL errors go to Finalise as the fifth argument, other exceptions as the
                    ' fourth.
                    cacheItem.Finalise(sqlExceptionMessage,
                                       id,
                                       Nothing,
                                       Nothing,
                                       dbException)

                Catch ex As Exception
                    cacheItem.Finalise(sqlExceptionMessage,
                                       id,
                                       Nothing,
                                       ex)

                Finally
                    ' Runs whether or not the fetch succeeded.
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                    da.Dispose()
                End Try

                ' A failed item skips the max-rows handler and ApplyLinq.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If

            End If

            ' This fires on every return of a truncated item, including cache hits, not only just
            ' after the fetch.
            If cacheItem.IsMaxRows Then
                Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Every filter except DBSearchText is reapplied, since a broader cached item may hold
            ' rows outside this request.
            Return cacheItem.ApplyLinq(TaxReturnTypeCaptionID, TaxReturnTypeID, ScreenID, IsNotExtraLabel, QuestionID, CCHExportQuestionInfoStatusID, CCHImportQuestionInfoStatusID, CopyQuestionInfoStatusID, IsNotMasterCaption)

        Finally
            ' Runs on every return, including cache hits where Show was never called.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
