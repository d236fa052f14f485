' Fetches a client project efficiency list from a stored procedure and keeps the results in an
' in-memory cache keyed by five filter values. API.Get first drops expired CacheItem entries. It
' then scans the remaining items, latest expiry first, for one whose filters match. Only when none
' matches does it open a connection, run the procedure with parameters built by
' CacheItem.SQLParameters, trim the rows to the configured maximum and add the item to the cache.
' CacheItem carries the filters and the result table, and Fields holds name strings for the
' columns of the returned set.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Client_ProjectEfficienyList
Public Class API


#Region "Settings"

    ''' <summary>
    ''' Supplied at construction and read every time Get opens a database connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ' base setup stuff
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Client_ProjectEfficienyList"

    ''' <summary>
    ''' Default property, so an instance can be indexed by a CacheItemID. It is true only when
    ''' exactly one cached item carries that id, so both zero and duplicate ids give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            'return true if already exists in cache
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Fields"

#End Region

#Region "Public Methods"


    ''' <summary>
    ''' Only stores the credentials; no connection is opened until Get has to query.
    ''' </summary>
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a live cached item for this filter set when one exists, otherwise queries the
    ''' database. A failed query returns its item without caching it, because the Add comes only
    ''' after a successful fill.
    ''' </summary>
    Public Function [Get](Optional IsNotComplete As Boolean = False, Optional LocationID? As Integer = Nothing, Optional OfficeID? As Integer = Nothing, Optional OfficeID_ServiceLineID? As Integer = Nothing, Optional TeamMemberUID? As Integer = Nothing) As CacheItem

        ' Built up front so that, when no cached match is found, this fresh item with no
        ' MasterData drives the database branch below.
        Dim result = New CacheItem(IsNotComplete, LocationID, OfficeID, OfficeID_ServiceLineID, TeamMemberUID)
        result.ProcName = "usp_GetClient_ProjectEfficienyList"
        result.RootName = "Client_ProjectEfficienyList"
        result.RootDisplayName = "Client_ProjectEfficienyList"

        Dim SourceString As String = Nothing

        ' Recorded on every call, whether or not the cache serves it.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Clear out expired cache items
            ' without this - possible memory leak 
            For n = 1 To CacheItemList.Count
                ' Count is read once when the loop starts, so each item is taken once and put back
                ' only if it has not expired. For example, with five items of which two are past
                ' their expiry, three remain.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Try to find a cached item
            For Each thisItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Items whose rows were cut at MaxRows compare every filter through ExactMatch,
                ' with IsNotComplete wrapped as a nullable to fit the same helper. Any mismatch
                ' moves on to the next item.
                If thisItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(thisItem.IsNotComplete, New Boolean?(IsNotComplete)) OrElse
                            Not GeneralHelpers.ExactMatch(thisItem.LocationID, LocationID) OrElse
                            Not GeneralHelpers.ExactMatch(thisItem.OfficeID, OfficeID) OrElse
                            Not GeneralHelpers.ExactMatch(thisItem.OfficeID_ServiceLineID, OfficeID_ServiceLineID) OrElse
                            Not GeneralHelpers.ExactMatch(thisItem.TeamMemberUID, TeamMemberUID) Then
                        Continue For
                    End If
                    ' The first match in descending-expiry order wins, so the item with the latest
                    ' expiry is reused.
                    result = thisItem
                    Exit For
                Else
                    ' Untruncated items compare IsNotComplete directly and the nullable filters
                    ' through ExactMatch.
                    If thisItem.IsNotComplete = IsNotComplete AndAlso
                            GeneralHelpers.ExactMatch(thisItem.LocationID, LocationID) AndAlso
                            GeneralHelpers.ExactMatch(thisItem.OfficeID, OfficeID) AndAlso
                            GeneralHelpers.ExactMatch(thisItem.OfficeID_ServiceLineID, OfficeID_ServiceLineID) AndAlso
                            GeneralHelpers.ExactMatch(thisItem.TeamMemberUID, TeamMemberUID) Then
                        result = thisItem
                        Exit For
                    End If
                End If
            Next


            ' If we didn't find a cached CacheItem, create one
            If result.MasterData Is Nothing Then
                ' create CacheItemID using datetime stamp
                result.CacheItemID = DateTime.Now.Ticks

                ' These per-procedure settings are looked up by the procedure's enum value each
                ' time a query actually runs.
                With result
                    .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_ProjectEfficienyList)
                    .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_ProjectEfficienyList)
                    .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_ProjectEfficienyList)
                End With

                ' run sp code
                Dim dbConn As New DAL.Framework.Connection
                Dim dbCmd As SqlClient.SqlCommand
                Dim dbAdapter As New SqlClient.SqlDataAdapter
                Dim dbDataTable As New DataTable

                ' Start time, passed to Finalise on every outcome.
                Dim ProcTicks = DateTime.Now.Ticks

                ' Each read of SQLParameters builds new SqlParameter objects, so this list and the
                ' one added to the command below never share instances.
                result.Parameters = result.SQLParameters

                Try
                    ' The hourglass is shown only when the database is queried.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' open connection
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(dbConn.ConnectionError)

                    ' Runs the procedure named on the item, using the timeout read above.
                    dbCmd = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}

                    dbCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    dbAdapter.SelectCommand = dbCmd

                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' while Fill loads the rows.
                    dbDataTable.BeginLoadData()
                    dbAdapter.Fill(dbDataTable)
                    dbDataTable.EndLoadData()

                    ' check for maxrows and trim if needed
                    Dim rowCount = dbDataTable.Rows.Count

                    ' With MaxRows 500 and 620 rows returned, the item is flagged and only the
                    ' first 500 rows are copied into a new table. Exactly 500 rows leaves it
                    ' unflagged. When MaxRows has no value, the comparison is not True, so nothing
                    ' is trimmed.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dbDataTable = dbDataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                    End If

                    ' A set MasterData is what separates a filled item from the fresh one tested
                    ' above.
                    result.MasterData = dbDataTable

                    ' add result to cache
                    CacheItemList.Add(result)

                    ' finalise
                    result.Finalise(SourceString, ProcTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments. In both
                    ' cases the item never reached the cache.
                    result.Finalise(SourceString, ProcTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception
                    result.Finalise(SourceString, ProcTicks, Nothing, ex, Nothing, False)

                Finally
                    dbConn?.CloseConn()

                    dbConn.Dispose()
                    dbAdapter.Dispose()

                End Try

                ' When Success is false, the item returns here and skips the max-rows handler.
                If Not result.Success Then Return result
            End If

            ' can do any member sorting, paging and filtering here
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Runs on every return path, including cache hits and the early failure return.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function

#End Region

End Class

Public Class CacheExpiry

End Class

#Region "Item"
''' <summary>
''' Holds one query's filter values, plus the result and cache data carried by the framework base
''' class. The five filters serve both as the cache key compared in API.Get and as the procedure's
''' parameters.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    ' required for cache
    Public Property IsNotComplete As Boolean



    ' Define parameters
    Public Property LocationID As Integer?
    Public Property OfficeID As Integer?
    Public Property OfficeID_ServiceLineID As Integer?
    Public Property TeamMemberUID As Integer?

    ''' <summary>
    ''' Creates a new list of input parameters on every read, in the order IsNotComplete,
    ''' LocationID, OfficeID, OfficeID_ServiceLineID, TeamMemberUID. Null filters are handed to
    ''' CreateParameter as they are.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("IsNotComplete", SqlDbType.Bit, ParameterDirection.Input, IsNotComplete),
                Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                Helpers.ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID),
                Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID)
                    }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the parameters from one fresh SQLParameters read.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Leaves IsNotComplete False and every nullable filter Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies the filters that API.Get later compares and sends to the procedure.
    ''' </summary>
    Public Sub New(IsNotComplete As Boolean, LocationID? As Integer, OfficeID? As Integer, OfficeID_ServiceLineID? As Integer, TeamMemberUID? As Integer)
        Me.IsNotComplete = IsNotComplete
        Me.LocationID = LocationID
        Me.OfficeID = OfficeID
        Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
        Me.TeamMemberUID = TeamMemberUID

    End Sub


#End Region

End Class
#End Region

''' <summary>
''' Column name strings for this data set, each equal to its own member name.
''' </summary>
Public Module Fields

    ' add fields that are in this set 
    Public CLIENTFULLNAME As String = "CLIENTFULLNAME"
    Public CLIENTID As String = "CLIENTID"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public LOCATIONID As String = "LOCATIONID"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"

End Module
End Namespace
