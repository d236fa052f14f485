' Returns related-project rows for a client and project filter. It reuses a cached result when one
' with the same ClientID and FilterProjectID is still live, and otherwise runs the stored
' procedure. Get settles the project argument, removes expired entries and searches the rest,
' latest expiry first. On a miss it queries, trims the result to the configured row limit and
' caches the table. CacheItem is both the lookup key and the parameter source, and Fields names
' the fields as string constants.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.Project_RelatedList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' One cache per API instance; entries are added only after their table is filled.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Project_RelatedList"
        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Usable as api(id). True only for exactly one item with that ID; False for none or
        ''' several.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' All three filters default to null. Example: Get(ClientID:=5, FilterProjectID:=3,
        ''' projectID:=7) looks up and queries with FilterProjectID 7, while Get(5, 3) uses 3.
        ''' </summary>
        Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal FilterProjectID As Integer? = Nothing, Optional ByVal projectID As Integer? = Nothing) As CacheItem
            ' Project.Details passes the project as projectID.
            If projectID.HasValue Then FilterProjectID = projectID

            ' Built after the projectID override, so the cache key and the SQL parameters both use
            ' the final FilterProjectID.
            Dim newItem As New CacheItem(ClientID, FilterProjectID)
            newItem.ProcName = "usp_GetProject_RelatedList"
            newItem.RootName = "Project_RelatedList"
            newItem.RootDisplayName = "Project_RelatedList"

            Dim ErrMsg As String = Nothing

            ' Recorded on every call, before the cache is consulted.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Delete Expired Items from Cache
                For n = 1 To CacheItemList.Count
                    ' Loops over the item count captured at the start, removing one item per pass
                    ' and putting it back only while it is unexpired; a failed TryTake just skips
                    ' the pass.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Retrieve Most Recent Cache Item (if any)
                For Each item As CacheItem In (From i In CacheItemList Where i.ExpiryDateTime > DateTime.Now Order By i.ExpiryDateTime Descending)
                    ' The scan query also filters on expiry, so an item that expires between the
                    ' purge and this scan is not reused. A truncated item is accepted only on an
                    ' exact match of both filters and is otherwise skipped.
                    If item.IsMaxRows Then
                        If ExactMatch(item.ClientID, ClientID) AndAlso ExactMatch(item.FilterProjectID, FilterProjectID) Then
                            newItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    ' Both nullable filters are compared with ExactMatch. Thanks to the descending
                    ' sort, the first hit has the latest expiry.
                    If ExactMatch(item.ClientID, ClientID) AndAlso ExactMatch(item.FilterProjectID, FilterProjectID) Then
                        newItem = item
                        Exit For
                    End If
                Next


                'If no Cache Item exists or has expired,get data from DB and add to Cache
                If newItem.MasterData Is Nothing Then

                    ' A miss: no live cached item matched, since every cached item has MasterData
                    ' set. The tick count becomes the ID that CacheExists searches for.
                    newItem.CacheItemID = DateTime.Now.Ticks

                    ' The settings are looked up for this procedure on each miss.
                    newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_RelatedList)
                    newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_RelatedList)
                    newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DALWhereClauseValue:=Constants.Enums.DBProcData.usp_GetProject_RelatedList)

                    Dim cnn As New Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDAdap As New SqlClient.SqlDataAdapter
                    Dim sqlDT As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' Kept on the item. The command gets its own fresh list below, because a
                    ' SqlParameter already in one collection cannot be added to another.
                    newItem.Parameters = newItem.SQLParameters

                    Try

                        ' Shown only when the database is about to be queried.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' An open failure is thrown as a general exception carrying the connection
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

                        ' Example: MaxRows 1000 and 1200 rows gives IsMaxRows True and a 1000-row
                        ' copy. MaxRows 0 with rows present makes CopyToDataTable throw on the
                        ' empty sequence, which ends in the general catch.
                        If sqlDT.Rows.Count > newItem.MaxRows Then
                            newItem.IsMaxRows = True
                            sqlDT = sqlDT.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable()
                        End If

                        newItem.MasterData = sqlDT

                        ' Caching comes before Finalise, and the catch branches never add, so only
                        ' filled tables are cached.
                        CacheItemList.Add(item:=newItem)
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks)

                    Catch sqlEx As SqlClient.SqlException
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks, sqlEx:=sqlEx)
                    Catch GenEx As Exception
                        newItem.Finalise(ErrMsg:=ErrMsg, startTicks:=startTicks, GenEx:=GenEx)
                    Finally
                        ' Closes and disposes the connection and the adapter on success or
                        ' failure.
                        cnn?.CloseConn()
                        cnn.Dispose()
                        sqlDAdap.Dispose()
                    End Try

                    ' Failed items skip the row-limit handler and are not cached.
                    If Not newItem.Success Then Return newItem

                End If

                ' Called for both fresh and cached truncated results.
                If newItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
                Return newItem

            Finally
                ' Runs on every path out of Get, even when the cache answered and the hourglass
                ' was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
    End Class

    ''' <summary>
    ''' Holds the two filter values used both for cache matching and as procedure inputs.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem
        Property ClientID As Integer?
        Property FilterProjectID As Integer?

        ''' <summary>
        ''' Creates fresh Int parameters on every read; a null ClientID or FilterProjectID is handed
        ''' to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter(
                        ParameterName:="ClientID",
                        ParameterSQLDbType:=SqlDbType.Int,
                        ParameterDirection:=ParameterDirection.Input,
                        ParameterValue:=Me.ClientID),
                    DAL.Helpers.ParameterHelper.CreateParameter(
                        ParameterName:="FilterProjectID",
                        ParameterSQLDbType:=SqlDbType.Int,
                        ParameterDirection:=ParameterDirection.Input,
                        ParameterValue:=Me.FilterProjectID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list with the same parameters as SQLParameters.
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
        ''' Lets Get create an item keyed by the requested filters before searching the cache.
        ''' </summary>
        Public Sub New(ClientID As Integer?, FilterProjectID As Integer?)
            Me.ClientID = ClientID
            Me.FilterProjectID = FilterProjectID
        End Sub
    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Field names as string constants, each equal to its own identifier.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public PROJECTID As String = "PROJECTID"
        Public PROJECTNAME As String = "PROJECTNAME"
        Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
        Public TAXYEARTEXT As String = "TAXYEARTEXT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public FILTERPROJECTID As String = "FILTERPROJECTID"
        Public ASSIGNEDTOUSERDISPLAYNAME As String = "ASSIGNEDTOUSERDISPLAYNAME"
        Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
        Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
        Public CHILDPROJECTCOUNT As String = "CHILDPROJECTCOUNT"
        Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
        Public PARENTPROJECTFULLNAME As String = "PARENTPROJECTFULLNAME"
        Public COMPLETEDDATE As String = "COMPLETEDDATE"
        Public FRONTLOADERUSERDISPLAYNAME As String = "FRONTLOADERUSERDISPLAYNAME"
        Public PREPARERUSERDISPLAYNAME As String = "PREPARERUSERDISPLAYNAME"
        Public REVIEWERUSERDISPLAYNAME As String = "REVIEWERUSERDISPLAYNAME"
        Public SIGNERUSERDISPLAYNAME As String = "SIGNERUSERDISPLAYNAME"
    End Module

End Namespace
