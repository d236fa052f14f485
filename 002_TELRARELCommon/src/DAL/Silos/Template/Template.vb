' Serves Template rows through an in-memory cache placed in front of the usp_GetTemplate stored
' procedure. API.Get first drops expired entries from CacheItemList and then looks for a cached
' CacheItem whose TemplateID can answer the request. Only on a miss does it open a connection with
' the constructor's credentials, fill a DataTable, cap it at MaxRows and add the new item to the
' list. Whichever item is used, ApplyLinq then returns a separate CacheItem whose MasterData holds
' just the rows for the requested TemplateID. The cache lives in each API instance, so callers get
' hits only when they reuse one instance.
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Template
    Public Class API
        ''' <summary>
        ''' Supplied once at construction; every cache miss in Get opens its connection with these
        ''' values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Holds the cached results for this instance; Get removes expired items here and adds each
        ''' item whose fill succeeded.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Template"
        ''' <summary>
        ''' True only when exactly one cached item carries this id; no match and duplicate ids both
        ''' give False. Ids are the Date.Now.Ticks taken when the item was fetched.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional TemplateID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(TemplateID)
            result.ProcName = "usp_GetTemplate"
            result.RootName = "Template"
            result.RootDisplayName = "Template"

            Dim cacheUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' The count is read once, and BlockingCollection is backed by a FIFO queue by
                ' default, so each current item is taken once and put back only if its
                ' ExpiryDateTime is still in the future. With three items where the second has
                ' expired, two remain afterwards in their original order.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so the most recently cached matching item wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated item lacks the rows past MaxRows, so it can answer only the
                    ' exact TemplateID it was fetched with.
                    If item.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(item.TemplateID, TemplateID) = False Then
                            Continue For
                        End If
                        result = item
                        Exit For
                    Else
                        ' A complete item fetched with no TemplateID holds all templates and can
                        ' serve any request; a request for TemplateID 5 reuses it, and ApplyLinq
                        ' later keeps only rows whose TEMPLATEID is 5.
                        If item.TemplateID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TemplateID, TemplateID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' Items get MasterData before they are added to the list, so Nothing here means no
                ' cached item matched and result is still the fresh item built above.
                If result.MasterData Is Nothing Then
                    ' The tick count doubles as the id that CacheExists looks up.
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTemplate)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTemplate)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTemplate)

                    Dim dataConnection As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim sqlDataAdapter As New SqlDataAdapter
                    Dim result_masterData As New DataTable
                    Dim queryLogID As Long = Date.Now.Ticks

                    ' The getter builds a new list on each call, so the list kept in Parameters
                    ' and the one added to the command are separate lists.
                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not (dataConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(dataConnection.ConnectionError)
                        End If

                        sqlCommand = New SqlCommand
                        sqlCommand.Connection = dataConnection.Conn()
                        sqlCommand.CommandType = CommandType.StoredProcedure
                        sqlCommand.CommandTimeout = result.QueryTimeout
                        sqlCommand.CommandText = result.ProcName
                        sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = sqlCommand
                        result_masterData.BeginLoadData()
                        sqlDataAdapter.Fill(result_masterData)
                        result_masterData.EndLoadData()

                        ' All returned rows are loaded first and then trimmed: with MaxRows 500
                        ' and 620 rows returned, the first 500 are kept and the item is flagged
                        ' IsMaxRows. If MaxRows were 0 while rows came back, CopyToDataTable would
                        ' get an empty sequence and throw into the general Catch.
                        If result_masterData.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            result_masterData = result_masterData.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = result_masterData
                        ' An exception thrown before this line skips the Add, so a failed fill is
                        ' not cached.
                        CacheItemList.Add(result)

                        result.Finalise(cacheUserName, queryLogID)

                    Catch ex As SqlException
                        ' SQL errors go in the fifth Finalise argument and other exceptions in the
                        ' fourth.
                        result.Finalise(cacheUserName, queryLogID, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(cacheUserName, queryLogID, Nothing, ex, Nothing)
                    Finally
                        If Not (dataConnection Is Nothing) Then
                            dataConnection.CloseConn()
                        End If
                        dataConnection.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try

                    ' Success is read after Finalise; a failed fetch is returned at once,
                    ' unfiltered, without the max-rows handler or ApplyLinq.
                    If result.Success = False Then
                        Return result
                    End If
                End If

                ' Runs for truncated items whether they were just fetched or taken from the cache.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' Callers get a new item with its own MasterData table, never the cached item
                ' itself.
                Return result.ApplyLinq(TemplateID)

            Finally
                ' Runs on every exit, including cache hits where the show call was never reached.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Property TemplateID As Integer?

        ''' <summary>
        ''' Built fresh on each read from the current TemplateID, which may be Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TemplateID", SqlDbType.Int, ParameterDirection.Input, Me.TemplateID)
                }
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Holds the same single parameter as SQLParameters, so ApplyLinq always takes its
        ''' filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters)

                Return result
            End Get
        End Property

        Sub New()

        End Sub

        Sub New(TemplateID As Integer?)
            Me.TemplateID = TemplateID
        End Sub

        ''' <summary>
        ''' Copies the cache metadata from this item into a new item, sets TemplateID to the
        ''' requested value and gives the new item a MasterData table of its own.
        ''' </summary>
        Public Function ApplyLinq(TemplateID As Integer?) _
                      As CacheItem
            ' The constructor value is overwritten on the next line, so the returned item reports
            ' the requested TemplateID, not the cached one.
            Dim result As New CacheItem(Me.TemplateID)
            result.TemplateID = TemplateID

            result.CacheItemID = Me.CacheItemID
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            If Not (Me.LinqParameters Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then
                Dim subsets As IEnumerable(Of DataRow)

                Try
                    ' A Nothing request keeps every row; otherwise the nullable comparison gives
                    ' Nothing for rows whose TEMPLATEID is null, the Where treats that as False,
                    ' and those rows are dropped.
                    subsets = (From row In Me.MasterData
                               Where (result.TemplateID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEMPLATEID) = result.TemplateID)
                               Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Template", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches the item
                ' gets Clone instead: an empty table with the same columns.
                If subsets IsNot Nothing AndAlso subsets.Count > 0 Then
                    result.MasterData = subsets.CopyToDataTable
                Else
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                result.MasterData = Me.MasterData.Copy
            End If

            Return result
        End Function

    End Class

    Public Module Fields
        Public TEMPLATEFULLNAME As String = "TEMPLATEFULLNAME"
        ''' <summary>
        ''' ApplyLinq filters on this column name, so it has to match the column the procedure
        ''' returns.
        ''' </summary>
        Public TEMPLATEID As String = "TEMPLATEID"
    End Module

End Namespace
