' Fetches the improvement list for one capital-gain property, from an in-memory cache when it can
' and from a stored procedure otherwise. Get first drops expired entries and then looks, newest
' expiry first, for an entry whose property ID matches. On a miss it runs the procedure with the
' item's SQLParameters, cuts the result to the configured row limit, and adds the item to the
' cache. The hourglass and max-rows callbacks on RENNONOR frame each call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.DataTableExtensions
Imports TELRAREL.Common.Helpers.Code
Imports TELRAREL.Common.Helpers.Code.General.ListExtensions
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxCapitalGainPropertyImprovement_List

    ''' <summary>
    ''' Each instance keeps its own cache list, so caching only lasts as long as the instance that
    ''' holds it.
    ''' </summary>
    Public Class API

#Region "Constructors"
        ''' <summary>
        ''' Supplies the server, database and login used to open the connection when the cache has
        ''' no entry.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            MyBase.New()
            Me._appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' A thread-safe collection; Get removes and re-adds items in it to purge expired ones.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxCapitalGainPropertyImprovement_List"
#End Region

#Region "Methods: Get"
        ''' <summary>
        ''' Default indexed property: true only when exactly one cached item has this ID, so
        ''' duplicate IDs count as absent.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From x In CacheItemList
                        Where x.CacheItemID = id).Count = 1
            End Get
        End Property

        ' gets data - from the cache or the database
        Public Function [Get](Optional TaxCapitalGainPropertyID As Integer? = Nothing) As CacheItem
            '
            ' init
            ' 
            Dim dataItem As New CacheItem(TaxCapitalGainPropertyID:=TaxCapitalGainPropertyID)
            ' The proc name is also used as the CommandText on a cache miss.
            dataItem.ProcName = "usp_GetTaxCapitalGainPropertyImprovement_List"
            dataItem.RootName = "TaxCapitalGainPropertyImprovement_List"
            dataItem.RootDisplayName = "TaxCapitalGainPropertyImprovement_List"
            Dim errMsg As String = Nothing
            ' The activity time is refreshed on every call, whether the cache is hit or missed.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                '
                ' get item from cache
                ' 
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Takes each item out once; only items that have not expired are added back,
                    ' so expired ones drop out. The loop count is read when the loop starts.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' Newest expiry first, so the freshest matching entry wins.
                For Each item As CacheItem In (From x In CacheItemList Order By x.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        ' Truncated and full entries are treated the same way here: either is
                        ' reused only when its property ID matches exactly.
                        If Not GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then Continue For
                        dataItem = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
                            dataItem = item
                            Exit For
                        End If
                    End If
                Next
                '
                ' populate item data 
                '
                If dataItem.MasterData Is Nothing Then
                    '
                    ' cache item config (for possible future insert into cache)
                    ' 
                    dataItem.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, expiry minutes and row limit all come from settings per
                    ' procedure; CacheItemID is the current tick count.
                    dataItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_List)
                    dataItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_List)
                    dataItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyImprovement_List)
                    '
                    ' create data objects
                    ' 
                    Dim DBConn = New Connection()
                    Dim Cmd As SqlClient.SqlCommand
                    Dim sda As New SqlClient.SqlDataAdapter()
                    Dim dt As New DataTable()
                    ' The start ticks are passed to Finalise, which has the start time for its
                    ' timing.
                    Dim execStartTicks As Long = DateTime.Now.Ticks
                    dataItem.Parameters = dataItem.SQLParameters()
                    Try
                        ' The hourglass is only shown on this database path, but it is hidden in
                        ' the outer Finally on every path.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        '
                        ' exec proc
                        '
                        If Not DBConn.OpenConn(_appDbCredentials.Server,
                                               _appDbCredentials.Database,
                                               _appDbCredentials.UserName,
                                               _appDbCredentials.Password) Then
                            ' Connection failures turn into an exception here, so they reach the
                            ' general Catch and Finalise.
                            Throw New Exception(DBConn.ConnectionError)
                        End If
                        Cmd = New SqlClient.SqlCommand() With
                            {
                                .Connection = DBConn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = dataItem.QueryTimeout,
                                .CommandText = dataItem.ProcName
                            }
                        Cmd.Parameters.AddRange(dataItem.SQLParameters.ToArray)
                        sda.SelectCommand = Cmd
                        dt.BeginLoadData()
                        sda.Fill(dt)
                        dt.EndLoadData()
                        '
                        ' determine if more rows than maxrows allows
                        ' 
                        Dim foundRows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 500 and 650 rows found, only the first 500 are
                        ' kept and IsMaxRows is set.
                        If foundRows > dataItem.MaxRows Then
                            dataItem.IsMaxRows = True

                            dt = dt.AsEnumerable.Take(dataItem.MaxRows.Value).CopyToDataTable
                        End If
                        '
                        ' update item in cache
                        ' 
                        dataItem.MasterData = dt
                        ' The item is cached only after a successful fill; when either catch runs,
                        ' nothing is added.
                        CacheItemList.Add(dataItem)
                        ' Finalise gets the SQL exception and the general exception in separate
                        ' argument positions, so the two catch blocks differ only in which
                        ' position they fill.
                        dataItem.Finalise(errMsg, execStartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        dataItem.Finalise(errMsg, execStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        dataItem.Finalise(errMsg, execStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Closes and disposes the connection and adapter whether the fetch
                        ' succeeded or not.
                        If DBConn IsNot Nothing Then DBConn.CloseConn()
                        DBConn.Dispose()
                        sda.Dispose()
                    End Try

                    ' A failed item is returned without the max-rows callback; the outer Finally
                    ' still runs.
                    If Not dataItem.Success Then Return dataItem
                End If

                ' The callback fires for truncated results from the cache as well as from the
                ' database.
                If dataItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(dataItem)

                Return dataItem
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
