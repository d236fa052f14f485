' Fetches LegacyProject rows through the usp_GetLegacyProject stored procedure and keeps each
' successful result in an in-memory cache held by the API instance. Get first drops expired
' entries, then looks for a cached item whose LegacyProjectID matches. Only on a miss does it open
' a connection with the credentials given to the constructor, fill a DataTable, trim it to the
' configured row limit and add it to the cache. CacheItem carries the request key and builds the
' SQL parameters used both for the command and for the cache record. Fields holds public string
' fields whose values equal their own names.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.LegacyProject
Public Class API

    ''' <summary>
    ''' Credentials used to open every database connection this instance makes; set once in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cache of results for this API instance. An item is added only after its DataTable has been
    ''' filled, so any item found here already has MasterData.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "LegacyProject"
    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID; zero or duplicate matches both
    ''' give False. Expired items still count until the next Get purges them.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Returns a new CacheItem on a miss, or the cached object itself on a hit, so two callers that
    ''' both hit the same entry receive the same instance.
    ''' </summary>
    Public Overloads Function [Get](Optional LegacyProjectID As Integer? = Nothing) As CacheItem

        Dim Response As New CacheItem(LegacyProjectID)
        Response.ProcName = "usp_GetLegacyProject"
        Response.RootName = "LegacyProject"
        Response.RootDisplayName = "LegacyProject"

        Dim infoMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Count is read once, so each entry present at the start is taken exactly once: live
            ' ones are re-added and expired ones are dropped. For example, with three entries of
            ' which one has expired, three TryTake calls leave two entries.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' The matching entry with the latest ExpiryDateTime wins. Both branches apply the same
            ' key test, so a row-capped entry is reused like any other.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.LegacyProjectID, LegacyProjectID) Then
                        Response = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.LegacyProjectID, LegacyProjectID) Then
                        Response = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached match was found, so the database is
            ' queried and the fresh Response takes its settings for usp_GetLegacyProject.
            If Response.MasterData Is Nothing Then

                ' The current time in ticks becomes the ID that CacheExists looks up.
                Response.CacheItemID = Date.Now.Ticks
                Response.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetLegacyProject)
                Response.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetLegacyProject)
                Response.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetLegacyProject)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adp As New SqlDataAdapter
                Dim tbl As New DataTable
                Dim startDateTime As Long = Date.Now.Ticks
                'assign the parameters used for caching
                Response.Parameters = Response.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = Response.QueryTimeout,
                            .CommandText = Response.ProcName
                        }
                        ' SQLParameters builds new SqlParameter objects on each read, so the
                        ' command gets instances separate from those stored in Parameters; one
                        ' SqlParameter cannot belong to two parameter collections.
                        cmd.Parameters.AddRange(Response.SQLParameters.ToArray)
                        adp.SelectCommand = cmd
                        tbl.BeginLoadData()
                        adp.Fill(tbl)
                        tbl.EndLoadData()

                        Dim recordCount = tbl.Rows.Count

                        ' Rows beyond MaxRows are cut off and the item is flagged: with MaxRows
                        ' 500 and 620 rows returned, the first 500 are kept and IsMaxRows is True.
                        ' If MaxRows is 0 and rows come back, Take yields nothing and
                        ' CopyToDataTable throws, which lands in the general handler below.
                        If recordCount > Response.MaxRows Then
                            Response.IsMaxRows = True
                            tbl = tbl.AsEnumerable.Take(Response.MaxRows).CopyToDataTable
                        End If

                        Response.MasterData = tbl

                        ' The item is cached before Finalise runs, and Finalise then works on the
                        ' same object the cache holds.
                        CacheItemList.Add(Response)
                        Response.Finalise(infoMessage, startDateTime)
                    Else
                        ' A failed open is turned into an exception so it is recorded through the
                        ' same Finalise path as query errors.
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch sex As SqlException
                    Response.Finalise(infoMessage, startDateTime, sqlEx:=sex)

                Catch ex As Exception
                    Response.Finalise(infoMessage, startDateTime, ex:=ex)

                Finally
                    ' Runs whether or not the fill succeeded, closing the connection and releasing
                    ' the adapter.
                    conn?.CloseConn()
                    conn.Dispose()
                    adp.Dispose()
                End Try
                ' A failed query returns here without reaching the max-rows handler.
                If Not Response.Success Then
                    Return Response
                End If
            End If
            ' Cache hits reach this too, so a capped entry raises HandleDALIsMaxRows every time it
            ' is served.
            If Response.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(Response)
            End If
            Return Response
        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry


End Class

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores the key that the cache search compares and that SQLParameters sends.
    ''' </summary>
    Public Sub New(LegacyProjectID As Integer?)
        Me.LegacyProjectID = LegacyProjectID
    End Sub

    Public Property LegacyProjectID As Integer?

    ''' <summary>
    ''' Builds one Int input parameter named LegacyProjectID from the current property value each
    ''' time it is read.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                CreateParameter("LegacyProjectID", SqlDbType.Int, ParameterDirection.Input, LegacyProjectID)
            }

        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the parameters from a fresh read of SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim linqParams As New List(Of SqlParameter)
            linqParams.AddRange(SQLParameters)
            Return linqParams

        End Get
    End Property

End Class

''' <summary>
''' Module-level Public String fields, each holding its own name as its value.
''' </summary>
Public Module Fields

    Public ACTUALFINISHDATE As String = "ACTUALFINISHDATE"
    Public ADMINCCHREPORTNAME As String = "ADMINCCHREPORTNAME"
    Public CCHCLIENTID As String = "CCHCLIENTID"
    Public CCHCLIENTSUBID As String = "CCHCLIENTSUBID"
    Public CCHPROJECTCOMPLEXITY As String = "CCHPROJECTCOMPLEXITY"
    Public COORDINATORCCHREPORTNAME As String = "COORDINATORCCHREPORTNAME"
    Public FILEHOLDERCCHREPORTNAME As String = "FILEHOLDERCCHREPORTNAME"
    Public FRONTLOADDATE As String = "FRONTLOADDATE"
    Public FRONTLOADERCCHREPORTNAME As String = "FRONTLOADERCCHREPORTNAME"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public LEGACYPROJECTID As String = "LEGACYPROJECTID"
    Public MIDAYS As String = "MIDAYS"
    Public MIRECEIVEDDATE As String = "MIRECEIVEDDATE"
    Public MISENTTOCLIENTDATE As String = "MISENTTOCLIENTDATE"
    Public MISENTTOTCDATE As String = "MISENTTOTCDATE"
    Public OFFICENAME As String = "OFFICENAME"
    Public PREPARERCCHREPORTNAME As String = "PREPARERCCHREPORTNAME"
    Public PROJECTID As String = "PROJECTID"
    Public PROJECTNAME As String = "PROJECTNAME"
    Public PROJECTOFFICE As String = "PROJECTOFFICE"
    Public PROJECTSTATUS As String = "PROJECTSTATUS"
    Public REVIEWERCCHREPORTNAME As String = "REVIEWERCCHREPORTNAME"
    Public SIGNERCCHREPORTNAME As String = "SIGNERCCHREPORTNAME"
    Public TAXCONTACTCCHREPORTNAME As String = "TAXCONTACTCCHREPORTNAME"
    Public CLIENTID As String = "CLIENTID"
    Public LEGACYPROJECTFULLNAME As String = "LEGACYPROJECTFULLNAME"
    Public SALESPERSONCCHREPORTNAME As String = "SALESPERSONCCHREPORTNAME"
    Public ENDPOINTTEXT As String = "ENDPOINTTEXT"
    Public ADMINUSERDISPLAYNAME As String = "ADMINUSERDISPLAYNAME"
    Public COORDINATORUSERDISPLAYNAME As String = "COORDINATORUSERDISPLAYNAME"
    Public FILEHOLDERUSERDISPLAYNAME As String = "FILEHOLDERUSERDISPLAYNAME"
    Public PREPARERUSERDISPLAYNAME As String = "PREPARERUSERDISPLAYNAME"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public REVIEWERUSERDISPLAYNAME As String = "REVIEWERUSERDISPLAYNAME"
    Public SALESPERSONUSERDISPLAYNAME As String = "SALESPERSONUSERDISPLAYNAME"
    Public SIGNERUSERDISPLAYNAME As String = "SIGNERUSERDISPLAYNAME"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
    Public TAXYEARTEXT As String = "TAXYEARTEXT"
    Public FRONTLOADERUSERDISPLAYNAME As String = "FRONTLOADERUSERDISPLAYNAME"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public TAXYEARFROM As String = "TAXYEARFROM"
    Public TAXYEARTO As String = "TAXYEARTO"

    Public CANNOTBECONVERTED As String = "CANNOTBECONVERTED"
    Public HASPROJECT As String = "HASPROJECT"


    Public CCHPROJECTID As String = "CCHPROJECTID"
    Public ISCONVERTIBLE As String = "ISCONVERTIBLE"
    Public ISNOTCONVERTIBLE As String = "ISNOTCONVERTIBLE"

End Module

End Namespace
