' Serves TaxEmployment_List data from an in-process cache keyed by TaxEmployerID and TaxReturnID,
' and loads from usp_GetTaxEmployment_List when nothing in the cache matches. Get first drops
' expired entries, then scans the rest newest first for a match on both keys. Only when no item
' matches does it open a connection, fill a DataTable, cap it at MaxRows and add the item to
' CacheItemList. CacheExists checks a CacheItemID handed out earlier. The RENNONOR hourglass
' callbacks bracket the work, and the hide callback runs on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployment_List

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmployment_List"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id. Ids come from
                ' DateTime.Now.Ticks at load time.
                Return _CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional TaxEmployerID As Integer? = Nothing, Optional TaxReturnID As Integer? = Nothing) As CacheItem
            Dim item = New CacheItem(TaxEmployerID, TaxReturnID)
            item.ProcName = "usp_GetTaxEmployment_List"
            item.RootName = "TaxEmployment_List"
            item.RootDisplayName = "TaxEmployment_List"

            Dim activeCompositeUser As String = Nothing
            ' Every call, whether it hits the cache or not, refreshes the shared last-activity
            ' time.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'purge expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If _CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then _CacheItemList.Add(taken)
                Next

                'and reverse order to give most recently cahched item
                For Each searchItem In CacheItemList.OrderByDescending(Function(ordered) ordered.ExpiryDateTime)

                    If searchItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(searchItem.TaxEmployerID, TaxEmployerID) OrElse
                            Not GeneralHelpers.ExactMatch(searchItem.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        item = searchItem
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(searchItem.TaxEmployerID, TaxEmployerID) AndAlso
                            GeneralHelpers.ExactMatch(searchItem.TaxReturnID, TaxReturnID) Then
                            item = searchItem
                            Exit For
                        End If
                    End If

                Next

                ' MasterData is still Nothing only when no cached item matched, because items are
                ' added to the list only after their table is set.
                If item.MasterData Is Nothing Then
                    ' The tick count becomes the id that CacheExists looks up. The timeout, expiry
                    ' minutes and row cap are read per procedure from the data layer.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmployment_List)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmployment_List)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmployment_List)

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
                        ' SQLParameters builds new SqlParameter objects on each read, so these are
                        ' distinct from the ones kept in item.Parameters. A SqlParameter can
                        ' belong to only one command's collection.
                        oCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        sdAdapter.SelectCommand = oCmd
                        ' BeginLoadData suspends notifications and constraint checks during Fill,
                        ' and EndLoadData restores them.
                        dtTable.BeginLoadData()
                        sdAdapter.Fill(dtTable)
                        dtTable.EndLoadData()

                        Dim iRowCount As Integer = dtTable.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, the table is cut to 500
                        ' rows and IsMaxRows is set. If MaxRows is Nothing, the comparison yields
                        ' Nothing and no rows are trimmed.
                        If iRowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dtTable = dtTable.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable()
                        End If

                        item.MasterData = dtTable
                        _CacheItemList.Add(item)
                        item.Finalise(activeCompositeUser, startTicks)
                    Catch ex1 As SqlClient.SqlException
                        ' SqlException and other exceptions go to different Finalise arguments. A
                        ' failure before the Add keeps the item out of the cache.
                        item.Finalise(activeCompositeUser, startTicks, , , ex1)
                    Catch ex2 As Exception
                        item.Finalise(activeCompositeUser, startTicks, , ex2)
                    Finally
                        ' Runs on success and failure alike.
                        If oConn IsNot Nothing Then oConn.CloseConn()
                        oConn.Dispose()
                        sdAdapter.Dispose()
                    End Try

                    If Not item.Success Then Return item
                End If

                ' Also raised on cache hits, so reusing a truncated item notifies again.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                Return item
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

#Region " Cache Item "

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxEmployerID As Integer?
        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID),
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxEmployerID As Integer?, TaxReturnID As Integer?)
            Me.TaxEmployerID = TaxEmployerID
            Me.TaxReturnID = TaxReturnID

        End Sub

    End Class

#End Region

End Namespace
