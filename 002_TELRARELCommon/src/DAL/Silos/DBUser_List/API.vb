' Fetches the DBUser_List result set from the usp_Permissions_GetDBUser_List stored procedure and
' keeps fetched results in an in-memory cache, so repeat requests can be served without another
' database call. API.Get builds a CacheItem from its six arguments, drops expired entries, then
' looks for a cached entry whose arguments match exactly or, for untruncated results, form a
' broader superset of the request. On a miss it runs the procedure, trims the rows to the
' configured maximum and stores the item. On both paths CacheItem.ApplyLinq then narrows the rows
' by role, system and composite-active flags into a new CacheItem for the caller, reading the
' column names held in Fields.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data

Namespace DAL.Silos.DBUser_List
    Public Class API


        ''' <summary>
        ''' Credentials supplied once at construction and used to open a connection on every cache
        ''' miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared cache of fetched results. With the default ConcurrentQueue backing, TryTake
        ''' removes the oldest item and Add appends, which the expiry sweep in Get relies on.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBUser_List"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry carries the id, so an id held twice reports
                ' False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)

            End Get
        End Property

        ''' <summary>
        ''' Initialise with the app DBConnect credentials required
        ''' by the middle layer to access SQL Stored Procedures
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Available to the Win SHell and business layer
        ''' to get a DBUser_List data set 
        ''' </summary>
        Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal UserRoleID As Integer? = Nothing, _
                              Optional ByVal IsNotSystem As Boolean = False, Optional ByVal FilterTaxAuthorityID As Integer? = Nothing, Optional ByVal FilterTeamRoleID As Integer? = Nothing, Optional ByVal IsCompositeActive As Boolean = False) As CacheItem

            ' Starts as the lookup key and becomes the result on a miss. It is replaced by a
            ' cached entry on a hit, which is detected later because a fresh item has no
            ' MasterData.
            Dim cacheItemResult = New CacheItem(DBSearchText, UserRoleID, IsNotSystem, FilterTaxAuthorityID, FilterTeamRoleID, IsCompositeActive)

            cacheItemResult.ProcName = "usp_Permissions_GetDBUser_List"
            cacheItemResult.RootName = "DBUser_List"
            cacheItemResult.RootDisplayName = "DBUser_List"
            Dim methodName As String = Nothing
            ' Recorded on every call, cache hits included.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try


                ' Remove from the Cache list any expired item
                For n = 1 To CacheItemList.Count
                    ' Each of the Count items present at the start is taken once and put back only
                    ' if it has not expired, so one pass rotates the whole queue and leaves only
                    ' live entries.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Scan the cache to see if this item
                ' has already been added to the cache
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' A truncated result may be missing rows that a broader query would need, so
                    ' it is reused only when all six arguments match exactly.
                    If cachedItem.IsMaxRows Then

                        ' Any mismatch skips to the next entry; entries are scanned latest expiry
                        ' first, so the freshest match wins.
                        If Not ExactMatch(cachedItem.DBSearchText, DBSearchText) OrElse Not ExactMatch(cachedItem.UserRoleID, UserRoleID) OrElse Not ExactMatch(cachedItem.IsNotSystem, IsNotSystem) OrElse Not ExactMatch(cachedItem.FilterTaxAuthorityID, FilterTaxAuthorityID) OrElse Not ExactMatch(cachedItem.FilterTeamRoleID, FilterTeamRoleID) OrElse Not ExactMatch(cachedItem.IsCompositeActive, IsCompositeActive) Then Continue For
                        cacheItemResult = cachedItem

                        Exit For

                    Else


                        ' An untruncated entry may be a superset. A cached null UserRoleID or
                        ' False IsNotSystem/IsCompositeActive means that filter was not applied,
                        ' so any requested value can be produced by ApplyLinq. Search text and the
                        ' two Filter IDs must still match, because they shape the rows the
                        ' procedure returns. Example: a cached search "ab" with UserRoleID Nothing
                        ' serves a request for "ab" with UserRoleID 3. VB string equality also
                        ' treats Nothing and "" as equal here.
                        If cachedItem.DBSearchText = DBSearchText _
                       AndAlso (Not cachedItem.UserRoleID.HasValue OrElse ExactMatch(cachedItem.UserRoleID, UserRoleID)) _
                            AndAlso (Not cachedItem.IsNotSystem OrElse cachedItem.IsNotSystem = IsNotSystem) _
                            AndAlso (ExactMatch(cachedItem.FilterTaxAuthorityID, FilterTaxAuthorityID)) _
                            AndAlso (ExactMatch(cachedItem.FilterTeamRoleID, FilterTeamRoleID)) _
                            AndAlso (Not cachedItem.IsCompositeActive OrElse cachedItem.IsCompositeActive = IsCompositeActive) Then
                            cacheItemResult = cachedItem

                            Exit For

                        End If
                    End If
                Next

                ' No MasterData means no cached entry was chosen, so the procedure must be run.
                If cacheItemResult.MasterData Is Nothing Then

                    ' Tick count at fetch time serves as the cache item id.
                    cacheItemResult.CacheItemID = DateTime.Now.Ticks
                    cacheItemResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
                    cacheItemResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
                    cacheItemResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
                    Dim dbConnection As New Connection
                    Dim dataAdapter As New SqlDataAdapter()

                    Dim command As SqlCommand
                    Dim Result = New DataTable
                    Dim operationID As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so the list stored here and
                    ' the one added to the command are separate parameter objects. A SqlParameter
                    ' cannot belong to two parameter collections at once.
                    cacheItemResult.Parameters = cacheItemResult.SQLParameters

                    Try
                        If RENNONOR.ShowDALHourGlass IsNot Nothing Then
                            RENNONOR.ShowDALHourGlass.Invoke()
                        End If

                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                             _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            ' A failed open is turned into an exception so it reaches the general
                            ' catch and Finalise below.
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        ' Create a new command/procedure
                        command = New SqlCommand(cacheItemResult.ProcName) With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, _
                                                    .CommandTimeout = cacheItemResult.QueryTimeout}

                        ' Add the parameters to the command
                        command.Parameters.AddRange(cacheItemResult.SQLParameters.ToArray)

                        ' Populate the data adapter
                        dataAdapter.SelectCommand = command

                        ' Fill the dataset with data returned from the stored procedure
                        Result.BeginLoadData()
                        dataAdapter.Fill(Result)
                        Result.EndLoadData()
                        Dim rowCount As Integer = Result.Rows.Count
                        ' If MaxRows is Nothing, the nullable comparison yields Nothing, which If
                        ' treats as False, so no trimming happens. Example: MaxRows 500 with 620
                        ' rows returned keeps the first 500 and flags IsMaxRows.
                        If rowCount > cacheItemResult.MaxRows Then

                            cacheItemResult.IsMaxRows = True
                            Result = Result.AsEnumerable().Take(cacheItemResult.MaxRows.Value).CopyToDataTable

                        End If

                        cacheItemResult.MasterData = Result

                        ' The item is added only after MasterData is set. A failure in opening,
                        ' filling or trimming happens before this line, so that result is not
                        ' cached.
                        CacheItemList.Add(cacheItemResult)
                        cacheItemResult.Finalise(methodName, operationID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ' SQL errors go to Finalise in a separate argument position from other
                        ' exceptions.
                        cacheItemResult.Finalise(methodName, operationID, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        cacheItemResult.Finalise(methodName, operationID, Nothing, ex, Nothing, False)

                    Finally
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        dataAdapter.Dispose()

                    End Try
                    ' A failed fetch is returned as is, without filtering or the max-rows handler.
                    If Not cacheItemResult.Success Then Return cacheItemResult

                End If

                If cacheItemResult.IsMaxRows Then

                    ' Raised for truncated results on cache hits as well as fresh fetches.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)

                End If

                ' ApplyLinq returns a new item with its own DataTable, so the caller never holds
                ' the cached table itself.
                Return cacheItemResult.ApplyLinq(UserRoleID, IsNotSystem, IsCompositeActive)


            Finally

                ' Runs on every exit path, including cache hits where the hourglass was not shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Carries one request's arguments with its result, and acts as both the cache key and the
    ''' returned value.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property DBSearchText As String

        Public Property UserRoleID As Integer?

        Public Property IsNotSystem As Boolean

        Public Property FilterTaxAuthorityID As Integer?

        Public Property FilterTeamRoleID As Integer?

        Public Property IsCompositeActive As Boolean

        ''' <summary>
        ''' Parameter names and types passed to the stored procedure; the two Bit flags are always
        ''' sent, even when False.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                    ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID),
                    ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem),
                    ParameterHelper.CreateParameter("FilterTaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, FilterTaxAuthorityID),
                    ParameterHelper.CreateParameter("FilterTeamRoleID", SqlDbType.Int, ParameterDirection.Input, FilterTeamRoleID),
                    ParameterHelper.CreateParameter("IsCompositeActive", SqlDbType.Bit, ParameterDirection.Input, IsCompositeActive)
                }

            End Get
        End Property

        ''' <summary>
        ''' Always holds the six SQL parameters, so ApplyLinq takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim lp = New List(Of SqlParameter)
                lp.AddRange(SQLParameters)

                Return lp
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal DBSearchText As String, ByVal UserRoleID As Integer?, ByVal IsNotSystem As Boolean, ByVal FilterTaxAuthorityID As Integer?, ByVal FilterTeamRoleID As Integer?, ByVal IsCompositeActive As Boolean)

            Me.DBSearchText = DBSearchText
            Me.UserRoleID = UserRoleID
            Me.IsNotSystem = IsNotSystem
            Me.FilterTaxAuthorityID = FilterTaxAuthorityID
            Me.FilterTeamRoleID = FilterTeamRoleID
            Me.IsCompositeActive = IsCompositeActive
        End Sub

        ''' <summary>
        ''' Filter a CacheItem object with LINQ from the original 
        ''' dataset returned from SQL Server
        ''' </summary>
        Public Function ApplyLinq(ByVal UserRoleID As Integer?, ByVal IsNotSystem As Boolean, ByVal IsCompositeActive As Boolean) As CacheItem


            ' Built from the cached item's criteria, then the three in-memory filter arguments are
            ' overwritten with the caller's values, so the returned item describes the caller's
            ' request.
            Dim New_CI As CacheItem = New CacheItem(DBSearchText, Me.UserRoleID, Me.IsNotSystem, FilterTaxAuthorityID, FilterTeamRoleID, Me.IsCompositeActive)
            New_CI.UserRoleID = UserRoleID
            New_CI.IsNotSystem = IsNotSystem
            New_CI.IsCompositeActive = IsCompositeActive


            ' Copy common fields
            New_CI.CacheItemID = Me.CacheItemID
            New_CI.CacheExpiryMins = Me.CacheExpiryMins
            New_CI.ExpiryDateTime = Me.ExpiryDateTime
            New_CI.ProcName = Me.ProcName
            New_CI.RootName = Me.RootName
            New_CI.RootDisplayName = Me.RootDisplayName
            New_CI.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim items As IEnumerable(Of DataRow)
                Try
                    ' A null UserRoleID or a False flag leaves that column unfiltered. A set
                    ' UserRoleID keeps only rows with that role, and a row whose USERROLEID is
                    ' null is dropped because the comparison yields Nothing. A True flag keeps
                    ' rows whose column is True. Field(Of Boolean) throws on a DBNull value.
                    items = Me.MasterData.AsEnumerable _
                        .Where(Function(row) (New_CI.UserRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.USERROLEID) = New_CI.UserRoleID) _
                                AndAlso (Not New_CI.IsNotSystem OrElse New_CI.IsNotSystem AndAlso row.Field(Of Boolean)(Fields.ISNOTSYSTEM) = New_CI.IsNotSystem) _
                                AndAlso (Not New_CI.IsCompositeActive OrElse New_CI.IsCompositeActive AndAlso row.Field(Of Boolean)(Fields.ISCOMPOSITEACTIVE) = New_CI.IsCompositeActive)) _
                        .Select(Function(row) row)
                    ' Forces the query to run inside the Try, so filter errors are wrapped with
                    ' the message below rather than surfacing later.
                    items = items.ToList()


                Catch E As Exception

                    ' Catch any exceptions generated by Linq and re-throw it with an explanation
                    Throw New Exception("Linq filtering exception for DBUser_List", E)

                End Try

                ' CopyToDataTable throws on an empty sequence, so no matches falls back to Clone,
                ' giving the same columns with no rows.
                If items IsNot Nothing AndAlso items.Count > 0 Then
                    New_CI.MasterData = items.CopyToDataTable
                Else
                    New_CI.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy original DataTable
                New_CI.MasterData = Me.MasterData.Copy
            End If

            ' Return the filtered class through to the client
            Return New_CI

        End Function


    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads USERROLEID, ISNOTSYSTEM and
    ''' ISCOMPOSITEACTIVE by these names.
    ''' </summary>
    Public Module Fields

        Public DBUSERID As String = "DBUSERID"

        Public DISPLAYNAME As String = "DISPLAYNAME"

        Public EMAILADDRESS As String = "EMAILADDRESS"

        Public USERINITIALS As String = "USERINITIALS"

        Public USERNAME As String = "USERNAME"

        Public USERROLEID As String = "USERROLEID"

        Public USERROLENAME As String = "USERROLENAME"

        Public ISNOTSYSTEM As String = "ISNOTSYSTEM"

        Public ISWEBUSER As String = "ISWEBUSER"

        Public FILTERTAXAUTHORITYID As String = "FILTERTAXAUTHORITYID"

        Public FILTERTEAMROLEID As String = "FILTERTEAMROLEID"

        Public JOBTITLENAME As String = "JOBTITLENAME"

        Public LOCATIONNAME As String = "LOCATIONNAME"

        Public USERGROUPNAME As String = "USERGROUPNAME"

        Public ASSIGNEDPROJECTCOUNT As String = "ASSIGNEDPROJECTCOUNT"

        Public ISWORKINGTODAYORTOMORROW As String = "ISWORKINGTODAYORTOMORROW"

        Public NEXTWORKINGDATE As String = "NEXTWORKINGDATE"

        Public ENDDATE As String = "ENDDATE"

        Public STARTDATE As String = "STARTDATE"

        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

        Public HASTWOFACTOR As String = "HASTWOFACTOR"

        Public CAFNO As String = "CAFNO"

        Public CPANO As String = "CPANO"

        Public PTINNO As String = "PTINNO"

        Public ISTESTSYSTEMUSER As String = "ISTESTSYSTEMUSER"

        Public HASDROPDOWN As String = "HASDROPDOWN"

        Public CANHAVEADMINPASSWORDRESET As String = "CANHAVEADMINPASSWORDRESET"

        Public ISALLLOCKED As String = "ISALLLOCKED"

        Public ISCOMPOSITEACTIVE As String = "ISCOMPOSITEACTIVE"

        Public ISNOTVERIFIED As String = "ISNOTVERIFIED"

        Public USERSTATUSNAME As String = "USERSTATUSNAME"

        Public CANHAVETWOFACTORAUTHENTICATOREMAIL As String = "CANHAVETWOFACTORAUTHENTICATOREMAIL"

        Public LASTLOGINDATETIME As String = "LASTLOGINDATETIME"


    End Module

End Namespace
