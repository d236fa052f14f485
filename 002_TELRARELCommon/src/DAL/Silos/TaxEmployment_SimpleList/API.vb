' Serves TaxEmployment_SimpleList data from an in-process cache keyed by TaxReturnID and
' TaxEmployerID, and loads from usp_GetTaxEmployment_SimpleList when nothing in the cache matches,
' after a row-security check tied to WebUID. Get resolves the caller's composite user name first,
' then purges expired entries and searches the rest newest first. If nothing matches, it fetches
' and caps a new table. It then returns ApplyLinq of the chosen item. WebUID plays no part in
' cache matching, so one cached load can serve calls with different WebUIDs.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployment_SimpleList

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmployment_SimpleList"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return _CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
        Optional TaxReturnID As Integer? = Nothing,
        Optional TaxEmployerID As Integer? = Nothing,
        Optional WebUID As Integer? = Nothing) As CacheItem

            Dim item As New CacheItem(TaxReturnID, TaxEmployerID)
            item.ProcName = "usp_GetTaxEmployment_SimpleList"
            item.RootName = "TaxEmployment_SimpleList"
            item.RootDisplayName = "TaxEmployment_SimpleList"

            Dim activeCompositeUser As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'security
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    item.Finalise(Nothing, , , , , True)
                    Return item
                End If
                If WebUID.HasValue Then
                    ' A failed lookup ends the call with that lookup's error message. On success,
                    ' the first row's COMPOSITEUSERNAME becomes the user passed to every Finalise
                    ' below.
                    Dim rs As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not rs.Success Then
                        item.Finalise(activeCompositeUser, , rs.ExtendedErrorMessage)
                        Return item
                    End If
                    activeCompositeUser = rs.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'purge expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If _CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then _CacheItemList.Add(taken)
                Next

                'and reverse order to give most recently cahched item
                For Each searchItem In CacheItemList.OrderByDescending(Function(ordered) ordered.ExpiryDateTime)

                    ' A truncated item's rows stop at MaxRows, so it is reused only when both keys
                    ' pass ExactMatch.
                    If searchItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(searchItem.TaxReturnID, TaxReturnID) OrElse
                            Not GeneralHelpers.ExactMatch(searchItem.TaxEmployerID, TaxEmployerID) Then
                            Continue For
                        End If
                        item = searchItem
                        Exit For
                    Else
                        ' An untruncated item loaded with a key of Nothing accepts any requested
                        ' value for that key. Example: a cached item with TaxReturnID 5 and
                        ' TaxEmployerID Nothing serves a request for 5 and 12.
                        If Not searchItem.TaxReturnID.HasValue OrElse GeneralHelpers.ExactMatch(searchItem.TaxReturnID, TaxReturnID) Then
                            If Not searchItem.TaxEmployerID.HasValue OrElse GeneralHelpers.ExactMatch(searchItem.TaxEmployerID, TaxEmployerID) Then
                                item = searchItem
                                Exit For
                            End If
                        End If
                    End If

                Next

                ' Reached only when no cached item matched. The tick count becomes the CacheExists
                ' id, and the timeout, expiry and row cap are read for this procedure.
                If item.MasterData Is Nothing Then
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployment_SimpleList)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployment_SimpleList)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployment_SimpleList)

                    Dim oConn As New Framework.Connection
                    Dim sdAdapter As New SqlClient.SqlDataAdapter
                    Dim dtTable As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    item.Parameters = item.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)
                        Dim oCmd As New SqlClient.SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        ' SQLParameters returns new objects on each read, so these are separate
                        ' from the list stored in item.Parameters.
                        oCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        sdAdapter.SelectCommand = oCmd
                        dtTable.BeginLoadData()
                        sdAdapter.Fill(dtTable)
                        dtTable.EndLoadData()

                        Dim iRowCount As Integer = dtTable.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, the table keeps the
                        ' first 500 and IsMaxRows is set. A Nothing MaxRows trims nothing.
                        If iRowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dtTable = dtTable.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable()
                        End If

                        item.MasterData = dtTable
                        _CacheItemList.Add(item)
                        item.Finalise(activeCompositeUser, startTicks)
                    Catch ex1 As SqlClient.SqlException
                        item.Finalise(activeCompositeUser, startTicks, , , ex1)
                    Catch ex2 As Exception
                        item.Finalise(activeCompositeUser, startTicks, , ex2)
                    Finally
                        ' Runs on success and failure alike. A failure before the Add leaves the
                        ' item out of the cache.
                        If oConn IsNot Nothing Then oConn.CloseConn()
                        oConn.Dispose()
                        sdAdapter.Dispose()
                    End Try

                    If Not item.Success Then Return item
                End If

                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                ' ApplyLinq gets the requested keys and WebUID rather than the cached item's, so
                ' this request's values reach it even when a broader cached item was chosen.
                Return item.ApplyLinq(TaxReturnID, TaxEmployerID, WebUID)
            Finally
                ' Runs on every return, including the security exits, so the hide callback fires
                ' even when the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

#Region " Cache Item "

    Public Class CacheExpiry

    End Class

#End Region

End Namespace
