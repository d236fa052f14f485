' Loads TaxType rows through the usp_GetTaxType stored procedure and keeps each result in a
' per-instance in-memory cache. Get first enforces row security and resolves the caller's
' composite user name. It then drops expired cache items and looks for a reusable one. Only on a
' miss does it open a connection, fill a DataTable, cut it to the configured row limit and cache
' it. Every successful path ends in CacheItem.ApplyLinq, so callers receive a filtered copy rather
' than the cached table itself.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxType
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of loaded results, shared by all calls on this instance; items enter only
    ''' after a successful fill and leave only when found expired at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxType"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries the id; zero or duplicate matches
            ' both give False.
            Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
        End Get
    End Property

    Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' No data could be returned if WebUID is supplied as the application row security could be limiting those rows
    ''' </summary>
    Function [Get](
        Optional ByVal TaxTypeID As Integer? = Nothing,
        Optional ByVal WebUID As Integer? = Nothing
    ) As CacheItem
        ' Starts as an empty request item and is swapped for a cached match if one is found; a
        ' MasterData of Nothing later on means the cache missed.
        Dim task As New CacheItem(TaxTypeID)
        With task
            .ProcName = "usp_GetTaxType"
            .RootName = "TaxType"
            .RootDisplayName = "TaxType"
        End With

        Dim compositeUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ' Under row security a call without WebUID is refused without touching the database,
            ' finalised with the last flag set.
            If Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                task.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return task
            End If

            If WebUID.HasValue Then
                Dim serviceResponse As DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not serviceResponse.Success Then
                    ' A failed security lookup ends the call with its extended error message and
                    ' no user name.
                    task.Finalise(compositeUserName, Nothing, serviceResponse.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return task
                End If
                ' The name is read from the first row of the lookup and is passed to every later
                ' Finalise.
                compositeUserName = serviceResponse.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Each item present at the start is taken once: live items are re-added and expired
            ' ones are dropped, which purges the cache before lookup.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry comes first. A truncated item is reused only for the same TaxTypeID,
            ' since it may lack other rows. A complete item is reused when it was loaded
            ' unfiltered, so it holds every row, or when its TaxTypeID is the same.
            For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxTypeID, TaxTypeID) Then
                        task = item
                        Exit For
                    End If
                ElseIf (Not item.TaxTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxTypeID, TaxTypeID)) Then
                    task = item
                    Exit For
                End If
            Next

            If task.MasterData Is Nothing Then
                task.CacheItemID = DateTime.Now.Ticks
                task.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(DAL.Framework.StoredProcedure.usp_GetTaxType)
                task.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Framework.StoredProcedure.usp_GetTaxType)
                task.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(DAL.Framework.StoredProcedure.usp_GetTaxType)
                Dim cn As New DAL.Framework.Connection
                Dim sc As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim ProcRanDate As Long = DateTime.Now.Ticks
                task.Parameters = task.SQLParameters
                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    sc = New SqlCommand() With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = task.QueryTimeout,
                        .CommandText = task.ProcName
                    }
                    sc.Parameters.AddRange(task.SQLParameters.ToArray)

                    da.SelectCommand = sc
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' MaxRows is nullable, and when it has no value the comparison is not true and
                    ' nothing is cut. With MaxRows 500 and 620 rows returned, the first 500 are
                    ' kept and IsMaxRows is set.
                    If dt.Rows.Count > task.MaxRows Then
                        task.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(task.MaxRows.Value).CopyToDataTable
                    End If

                    task.MasterData = dt
                    ' Cached only after a successful fill, so failed loads are never reused.
                    CacheItemList.Add(task)
                    task.Finalise(compositeUserName, ProcRanDate, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    task.Finalise(compositeUserName, ProcRanDate, Nothing, Nothing, sqlException, False)
                Catch genericException As Exception
                    task.Finalise(compositeUserName, ProcRanDate, Nothing, genericException, Nothing, False)
                Finally
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' Failures return the unfiltered task carrying the error recorded by Finalise.
                If Not task.Success Then
                    Return task
                End If
            End If

            If task.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(task)
            End If

            ' Apply Linq
            Return task.ApplyLinq(TaxTypeID)
        Finally
            ' Runs on every exit, including the early returns taken before the hourglass was
            ' shown.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
