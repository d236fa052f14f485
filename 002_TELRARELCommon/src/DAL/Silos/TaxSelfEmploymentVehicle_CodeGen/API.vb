' Serves TaxSelfEmploymentVehicle_CodeGen data from an in-memory cache kept per API instance, and
' runs the usp_GetTaxSelfEmploymentVehicle_CodeGen stored procedure on a miss. Get first drops
' expired entries, then reuses the newest item whose TaxReturnID matches exactly. If none matches,
' it runs the procedure with the credentials given at construction, caps the row count, stores the
' result and records timing through Finalise. A failed load returns the unfiltered item, and every
' other path ends in ApplyLinq with the activity and TaxSelfEmploymentID filters, with the
' RENNONOR hourglass and max-rows callbacks raised along the way.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle_CodeGen
    Public Class API


#Region "Private"
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
#End Region

#Region "Infratructure"
        ''' <summary>
        ''' Shared by every Get call on this instance; BlockingCollection allows concurrent adds and
        ''' takes.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxSelfEmploymentVehicle_CodeGen"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; duplicates give False.
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region "Init"
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Get"
        Public Function [Get](
            Optional IsActive As Boolean = False,
            Optional IsNotActive As Boolean = False,
            Optional TaxReturnID As Integer? = Nothing,
            Optional TaxSelfEmploymentID As Integer? = Nothing) As CacheItem

            ' A cached match replaces this item; the load below runs only when the chosen item has
            ' no MasterData.
            Dim uspCacheItem As New CacheItem(TaxReturnID) With {
                .ProcName = "usp_GetTaxSelfEmploymentVehicle_CodeGen",
                .RootName = "TaxSelfEmploymentVehicle_CodeGen",
                .RootDisplayName = "TaxSelfEmploymentVehicle_CodeGen"
            }
            Dim CrudServerMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' clear out all expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each pass takes one item and puts it back only if it has not expired. With
                    ' the default queue ordering, Count passes visit each item once, and Count is
                    ' read once when the loop starts.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest expiry first, so the most recently loaded match wins; truncated IsMaxRows
                ' items, like all others, are reused only on an exact TaxReturnID match.
                For Each item As CacheItem In (From item1 As CacheItem In CacheItemList Order By item1.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            uspCacheItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        uspCacheItem = item
                        Exit For
                    End If
                Next

                ' retrieve and process a new SP call if cache is empty
                If uspCacheItem.MasterData Is Nothing Then

                    ' set start datetime
                    uspCacheItem.CacheItemID = DateTime.Now.Ticks

                    ' set retreival params
                    uspCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DAL.StoredProcedures.usp_GetTaxSelfEmploymentVehicle_CodeGen)
                    uspCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DAL.StoredProcedures.usp_GetTaxSelfEmploymentVehicle_CodeGen)
                    uspCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DAL.StoredProcedures.usp_GetTaxSelfEmploymentVehicle_CodeGen)

                    Dim Conn As New Connection
                    Dim Cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim Adp As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim Data As New DataTable
                    ' Ticks taken before the call, passed to Finalise to time the load.
                    Dim StartTicks As Long = Date.Now.Ticks

                    ' load parameters
                    uspCacheItem.Parameters = uspCacheItem.SQLParameters

                    Try

                        ' show hourglass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        ' set command params
                        Cmd = New SqlCommand With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = uspCacheItem.QueryTimeout,
                            .CommandText = uspCacheItem.ProcName
                         }
                        Cmd.Parameters.AddRange(uspCacheItem.SQLParameters.ToArray)
                        Adp.SelectCommand = Cmd

                        ' add load data
                        Data.BeginLoadData()
                        Adp.Fill(Data)
                        Data.EndLoadData()

                        ' test and transfer data
                        If Data.Rows.Count > uspCacheItem.MaxRows Then
                            uspCacheItem.IsMaxRows = True
                            ' Example: with MaxRows 500 and 620 returned rows, the first 500 are
                            ' kept and the item is flagged as truncated.
                            Data = (From row As DataRow In Data Take uspCacheItem.MaxRows).CopyToDataTable()
                        End If
                        uspCacheItem.MasterData = Data

                        ' save down data
                        CacheItemList.Add(uspCacheItem)

                        ' finalise cache item
                        uspCacheItem.Finalise(CrudServerMessage, StartTicks)

                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments; either
                        ' way the item is not cached if the error came before the Add.
                        uspCacheItem.Finalise(CrudServerMessage, StartTicks, , , ex)
                    Catch ex As Exception
                        uspCacheItem.Finalise(CrudServerMessage, StartTicks, , ex)
                    Finally
                        If Not Conn Is Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        Adp.Dispose()
                    End Try

                    ' A failed load is returned unfiltered and ApplyLinq is skipped.
                    If uspCacheItem.Success = False Then
                        Return uspCacheItem
                    End If

                End If

                'handle IsMaxRows
                If uspCacheItem.IsMaxRows Then
                    ' Runs for truncated items taken from the cache as well as freshly loaded
                    ' ones.
                    If RENNONOR.HandleDALIsMaxRows Is Nothing = False Then
                        RENNONOR.HandleDALIsMaxRows?.Invoke(uspCacheItem)
                    End If
                End If

                ' The activity and TaxSelfEmploymentID filters are applied only here, so they play
                ' no part in cache lookup, which matches on TaxReturnID alone.
                Return uspCacheItem.ApplyLinq(IsActive, IsNotActive, TaxSelfEmploymentID)
            Finally
                ' Hides the hourglass on every exit from Get, including cache hits where it was
                ' never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Save"
#End Region

    End Class
End Namespace
