' Reads and writes the tax-return confirm-notification flag through stored procedures, using the
' credentials given to the constructor. Get serves a shared in-memory cache: it first drops
' expired entries, then reuses the entry that expires last. Only when no entry is left does it
' query the database, cap the rows, and add the new entry. Save writes the flag and reads back the
' TaxReturnID output parameter. It then expires save-related caches whether or not the write
' succeeded. Both methods report errors through Finalise on the result object instead of throwing,
' and hide the hourglass on every exit.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports System.Web
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_IsConfirmNotification
    Public Class API

#Region "Private"
        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Properties"
        ''' <summary>
        ''' Thread-safe collection shared by all Get calls on this instance; entries are only added
        ''' after a successful fill.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_IsConfirmNotification"

        ''' <summary>
        ''' True only when exactly one cached entry has this ID; zero or duplicate matches both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim qry = From item As CacheItem In CacheItemList
                          Where item.CacheItemID = id
                          Select item

                Return qry.Count = 1
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "GET"
        Public Function [Get]() As CacheItem

            Dim CI As New CacheItem With {
                .ProcName = "usp_GetTaxReturn_IsConfirmNotification",
                .RootName = "TaxReturn_IsConfirmNotification",
                .RootDisplayName = "TaxReturn_IsConfirmNotification"
            }
            Dim ExLog As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now()

            Try
                ' Takes each entry once and puts back only those not yet expired, so expired
                ' entries are purged. The count is read once before the loop, so re-added entries
                ' are not taken again.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next


                ' Picks the entry with the latest expiry; if the cache is empty, CI keeps the
                ' fresh item with no MasterData.
                For Each item In (From cacheEntry As CacheItem In CacheItemList Order By cacheEntry.ExpiryDateTime Descending)
                    CI = item
                    Exit For
                Next

                ' A null MasterData means nothing was reused, so the database is queried.
                If CI.MasterData Is Nothing Then

                    ' Current ticks serve as the new entry's ID, the value CacheExists looks up.
                    CI.CacheItemID = Date.Now.Ticks()
                    CI.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_IsConfirmNotification)
                    CI.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_IsConfirmNotification)
                    CI.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_IsConfirmNotification)

                    Using cn As New Connection, da As New SqlDataAdapter
                        Dim cmd As SqlCommand
                        Dim dt As New DataTable
                        Dim StartTicks As Long = DateTime.Now.Ticks
                        CI.Parameters = CI.SQLParameters
                        Try
                            RENNONOR.ShowDALHourGlass?.Invoke()
                            If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                                cmd = New SqlCommand With {
                                        .Connection = cn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = CI.QueryTimeout,
                                        .CommandText = CI.ProcName
                                    }
                                cmd.Parameters.AddRange(CI.SQLParameters.ToArray)
                                da.SelectCommand = cmd

                                dt.BeginLoadData()
                                da.Fill(dt)
                                dt.EndLoadData()
                                ' Caps the table and flags it; for example, with MaxRows 500 and
                                ' 620 rows returned, only the first 500 rows are kept and
                                ' IsMaxRows becomes True.
                                If dt.Rows.Count > CI.MaxRows Then
                                    CI.IsMaxRows = True
                                    dt = (From row As DataRow In dt).Take(CI.MaxRows).CopyToDataTable
                                End If

                                CI.MasterData = dt
                                ' The entry is cached before Finalise runs, so later Get calls
                                ' reuse it until its expiry passes.
                                CacheItemList.Add(CI)
                                CI.Finalise(ExLog, StartTicks, Nothing, Nothing, Nothing, False)

                            Else
                                Throw New Exception(cn.ConnectionError)
                            End If
                        Catch ex As SqlException
                            CI.Finalise(ExLog, StartTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            CI.Finalise(ExLog, StartTicks, Nothing, ex, Nothing, False)
                        Finally
                            cn?.CloseConn()
                        End Try
                    End Using

                    ' On failure the item goes back with its error state, skipping the max-rows
                    ' handler.
                    If Not CI.Success Then Return CI

                End If

                ' Runs for reused entries too, because IsMaxRows is stored on the cached item.
                If CI.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CI)

                Return CI
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

#Region "SAVE"

        Public Function Save(
                            IsConfirmNotification As Boolean,
                            TaxReturnID As Integer?
                            ) As ProcResult

            Dim SqlParameters As New List(Of SqlParameter)
            Dim ExLog As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now()

            Try

                SqlParameters.Add(ParameterHelper.CreateParameter("IsConfirmNotification", SqlDbType.Bit, ParameterDirection.Input, IsConfirmNotification))
                ' InputOutput so the procedure can return the TaxReturnID it saved, which becomes
                ' PR.ReturnValue.
                SqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))

                Dim PR As New ProcResult With {
                    .ProcName = "usp_SaveTaxReturn_IsConfirmNotification",
                    .RootName = "TaxReturn_IsConfirmNotification",
                    .Parameters = SqlParameters,
                    .ProcType = Constants.Enums.ProcType.Save
                }

                RENNONOR.ShowDALHourGlass?.Invoke()
                Using cn As New Connection
                    Dim cmd As SqlCommand
                    Dim StartTicks As Long = DateTime.Now.Ticks

                    Try
                        If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            cmd = New SqlCommand With {
                                .Connection = cn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_IsConfirmNotification),
                                .CommandText = PR.ProcName
                            }
                            cmd.Parameters.AddRange(SqlParameters.ToArray)
                            cmd.ExecuteNonQuery()

                            ' A missing output value is treated as a failure; the general Catch
                            ' below records it through Finalise.
                            If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

                            PR.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)
                            ' Records a cache-expiry entry for this save only when not running as
                            ' web.
                            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_IsConfirmNotification)
                            PR.Finalise(ExLog, StartTicks, Nothing, Nothing, Nothing, False)

                        Else
                            Throw New Exception(cn.ConnectionError)
                        End If

                    Catch ex As SqlException
                        PR.Finalise(ExLog, StartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        PR.Finalise(ExLog, StartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' In Finally, so save-related caches are expired even when the command
                        ' fails.
                        CacheExpiry.ExpireSaveRelatedCache()
                        cn?.CloseConn()
                    End Try
                End Using

                Return PR

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region


    End Class

End Namespace
