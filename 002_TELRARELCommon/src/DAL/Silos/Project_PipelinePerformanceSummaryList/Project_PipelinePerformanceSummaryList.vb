' Serves the pipeline performance summary list from a per-instance cache, and runs the stored
' procedure only when no cached result matches the caller's HasNoParentProject and ReportDate. Get
' first removes expired entries, then scans the rest, latest expiry first. On a miss it fills a
' DataTable, trims it to the configured row limit and adds it to the cache. CacheItem is both the
' cache key and the source of the SQL parameters, and Fields holds field names as string
' constants.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.Project_PipelinePerformanceSummaryList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance. Items are added only after their MasterData
        ''' is filled, so any entry found here holds query results.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Project_PipelinePerformanceSummaryList"
        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Default property, so callers can write api(id). True only when exactly one cached item
        ''' has the ID; no match and duplicate IDs both give False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' An omitted HasNoParentProject is Nothing, which for a Boolean is False, so a call with
        ''' no arguments asks for False with a null ReportDate.
        ''' </summary>
        Public Function [Get](Optional ByVal HasNoParentProject As Boolean = Nothing, Optional ByVal ReportDate As Date? = Nothing) As CacheItem

            Dim newItem As New CacheItem(HasNoParentProject, ReportDate)
            newItem.ProcName = "usp_GetProject_PipelinePerformanceSummaryList"
            newItem.RootName = "Project_PipelinePerformanceSummaryList"
            newItem.RootDisplayName = "Project_PipelinePerformanceSummaryList"

            Dim ErrMsg As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Delete Expired Items from Cache
                For n = 1 To CacheItemList.Count
                    ' Count is read once when the loop starts. Each pass takes one item and
                    ' re-adds it only while it is unexpired, so expired items are dropped, and a
                    ' failed TryTake just skips that pass.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Retrieve Most Recent Cache Item (if any)
                For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    ' A truncated result is reused only when both filters match exactly; otherwise
                    ' it is skipped rather than falling through to the test below.
                    If item.IsMaxRows Then
                        If ExactMatch(item.HasNoParentProject, HasNoParentProject) AndAlso ExactMatch(item.ReportDate, ReportDate) Then
                            newItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    ' HasNoParentProject is compared with = here. Because of the descending sort,
                    ' the first hit has the latest expiry.
                    If item.HasNoParentProject = HasNoParentProject AndAlso ExactMatch(item.ReportDate, ReportDate) Then
                        newItem = item
                        Exit For
                    End If
                Next


                'If no Cache Item exists or has expired,get data from DB and add to Cache
                If newItem.MasterData Is Nothing Then

                    ' Reached only on a miss, because every cached item carries MasterData. The
                    ' tick count becomes the ID that CacheExists looks up.
                    newItem.CacheItemID = DateTime.Now.Ticks

                    ' The timeout, expiry minutes and row limit are read for this procedure on
                    ' every miss.
                    newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceSummaryList)
                    newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceSummaryList)
                    newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceSummaryList)

                    Dim cnn As New Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDAdap As New SqlClient.SqlDataAdapter
                    Dim sqlDT As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' Kept on the item, while the command below gets a separately built list. Each
                    ' read of SQLParameters creates new SqlParameter objects, and one SqlParameter
                    ' cannot belong to two parameter collections.
                    newItem.Parameters = newItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is thrown as a general exception carrying the connection
                        ' error, so it is finalised through the GenEx branch.
                        If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)

                        sqlCmd = New SqlClient.SqlCommand() With {
                            .Connection = cnn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newItem.QueryTimeout,
                                .CommandText = newItem.ProcName}

                        sqlCmd.Parameters.AddRange(newItem.SQLParameters.ToArray())
                        sqlDAdap.SelectCommand = sqlCmd
                        sqlDT.BeginLoadData()
                        sqlDAdap.Fill(sqlDT)
                        sqlDT.EndLoadData()

                        ' Example: with MaxRows 500 and 520 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. With MaxRows 0 and any rows, Take
                        ' yields nothing and CopyToDataTable throws, which the general catch
                        ' records.
                        If sqlDT.Rows.Count > newItem.MaxRows Then
                            newItem.IsMaxRows = True
                            sqlDT = sqlDT.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable()
                        End If

                        newItem.MasterData = sqlDT

                        ' Added before Finalise, and the catch branches never add, so a failed
                        ' query is not cached and is retried on the next call.
                        CacheItemList.Add(item:=newItem)
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks)

                    Catch sqlEx As SqlClient.SqlException
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks, sqlEx:=sqlEx)
                    Catch GenEx As Exception
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks, GenEx:=GenEx)
                    Finally
                        cnn?.CloseConn()
                        cnn.Dispose()
                        sqlDAdap.Dispose()
                    End Try

                    ' A failed item returns here without reaching the row-limit handler; the outer
                    ' Finally still runs.
                    If Not newItem.Success Then Return newItem

                End If

                ' Also runs for cache hits, so a truncated cached result triggers the handler on
                ' every call that receives it.
                If newItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
                Return newItem

            Finally
                ' Runs on every exit path, including cache hits where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
    End Class

    ''' <summary>
    ''' The filter properties are compared when matching cached entries and are also turned into
    ''' procedure parameters.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        Property HasNoParentProject As Boolean
        Property ReportDate As Date?

        ''' <summary>
        ''' Builds a new list of new Bit and Date parameters on every read. A null ReportDate is
        ''' handed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter(
                        ParameterName:="HasNoParentProject",
                        ParameterSQLDbType:=SqlDbType.Bit,
                        ParameterDirection:=ParameterDirection.Input,
                        ParameterValue:=Me.HasNoParentProject),
                    DAL.Helpers.ParameterHelper.CreateParameter(
                        ParameterName:="ReportDate",
                        ParameterSQLDbType:=SqlDbType.Date,
                        ParameterDirection:=ParameterDirection.Input,
                        ParameterValue:=Me.ReportDate)}
            End Get
        End Property

        ''' <summary>
        ''' Copies the current SQLParameters into a new list with the same content.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlClient.SqlParameter)
                ParameterList.AddRange(SQLParameters)
                Return ParameterList
            End Get
        End Property

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Used by Get to seed a new item with the requested filters before the cache lookup.
        ''' </summary>
        Public Sub New(HasNoParentProject As Boolean, ReportDate As Date?)
            Me.HasNoParentProject = HasNoParentProject
            Me.ReportDate = ReportDate
        End Sub
    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Field names as string constants, each equal to its own identifier.
    ''' </summary>
    Public Module Fields
        Public KPISTATUSID As String = "KPISTATUSID"
        Public KPISTATUSNAME As String = "KPISTATUSNAME"
        Public PROJECTCOUNT As String = "PROJECTCOUNT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
        Public PROJECTPERCENT As String = "PROJECTPERCENT"
        Public PROJECTTAXYEARCOUNT As String = "PROJECTTAXYEARCOUNT"
        Public PROJECTTAXYEARPERCENT As String = "PROJECTTAXYEARPERCENT"
    End Module

End Namespace
