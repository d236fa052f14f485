' LOADS ROWS FROM THE USP_GETLASTTAXFILEYEARTYPE STORED PROCEDURE AND SERVES THEM THROUGH A CACHE
' HELD BY EACH API INSTANCE, KEYED BY AN OPTIONAL ID. WHEN ROW SECURITY IS ON, GET REFUSES A CALL
' THAT HAS NO WEBUID. WHEN A WEBUID IS GIVEN, GET FIRST RESOLVES THE USER'S COMPOSITE USER NAME,
' WHICH IS THEN PASSED TO EVERY FINALISE CALL. AFTER THAT IT FOLLOWS THE SAME SWEEP, MATCH, LOAD
' AND CACHE STEPS AS THE OTHER SILOS. CACHEITEM.APPLYLINQ THEN BUILDS A NEW ITEM WHOSE TABLE HOLDS
' EITHER ALL ROWS OR ONLY THOSE FOR THE REQUESTED ID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.LastTaxFileYearType
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' SHARED BY EVERY GET CALL ON THIS INSTANCE. ENTRIES ARE ADDED ONLY AFTER A SUCCESSFUL QUERY
    ''' AND ARE DROPPED ONLY BY THE EXPIRY SWEEP.
    ''' </summary>
    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "LastTaxFileYearType"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' TRUE ONLY WHEN EXACTLY ONE ENTRY HAS THIS ID, SO A DUPLICATE TICKS VALUE READS AS
            ' FALSE.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ByVal LastTaxFileYearTypeID As Integer? = Nothing,
                           Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' STARTS AS THE REQUEST ITEM. IT IS REPLACED BY A CACHE HIT OR FILLED FROM THE DATABASE.
        Dim ci As New CacheItem(LastTaxFileYearTypeID)
        ci.ProcName = "usp_GetLastTaxFileYearType"
        With ci
            .RootName = "LastTaxFileYearType"
            .RootDisplayName = "LastTaxFileYearType"
        End With
        Dim USCN As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' WITH ROW SECURITY ON, A CALL WITHOUT A WEBUID IS FINALISED WITH ITS LAST FLAG SET.
            ' IT RETURNS WITHOUT QUERYING OR CACHING, AND THE OUTER FINALLY STILL RUNS.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ci
            End If

            If WebUID.HasValue Then
                ' IF THE USER LOOKUP FAILS, ITS EXTENDED ERROR MESSAGE IS PASSED TO FINALISE AND
                ' NOTHING IS QUERIED.
                Dim cach As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cach.Success Then
                    ci.Finalise(USCN, Nothing, cach.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                Else
                    ' ASSUMES A SUCCESSFUL LOOKUP HAS AT LEAST ONE ROW. WITHOUT A WEBUID, USCN
                    ' STAYS NOTHING.
                    USCN = cach.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            'TIDY OUT EXPIRED ITEMS 
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' EACH PASS TAKES ONE ENTRY AND PUTS IT BACK ONLY IF IT HAS NOT EXPIRED. THE LOOP
                ' COUNT IS FIXED AT THE START, SO EACH ENTRY PRESENT THEN IS CHECKED ONCE.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            'FIND FIRST VALID ENTRY ON ITEM
            For Each item In From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending
                ' ENTRIES ARE TRIED NEWEST EXPIRY FIRST. AN UNTRUNCATED ENTRY CACHED WITH NO ID
                ' HOLDS ALL ROWS, SO IT CAN ANSWER A REQUEST FOR ID 4, WHICH APPLYLINQ THEN
                ' NARROWS. A TRUNCATED ENTRY, OR ONE CACHED FOR A SPECIFIC ID, IS REUSED ONLY WHEN
                ' EXACTMATCH ACCEPTS THE TWO IDS.
                If item.IsMaxRows Then
                    'WE MUST MATCH FULLY
                    If GeneralHelpers.ExactMatch(item.LastTaxFileYearTypeID, LastTaxFileYearTypeID) Then
                        'MATCH
                        ci = item
                        Exit For
                    End If
                Else
                    'NON MAXROWS - ALLOW ANY MATCH AGAINST NULL
                    If Not item.LastTaxFileYearTypeID.HasValue OrElse
                        GeneralHelpers.ExactMatch(item.LastTaxFileYearTypeID, LastTaxFileYearTypeID) Then

                        'MATCH
                        ci = item
                        Exit For
                    End If
                End If
            Next item

            'NOT FOUND IN CACHE - COD
            If ci.MasterData Is Nothing Then
                ' A HIT ALREADY HOLDS MASTERDATA, SO THIS BRANCH RUNS ONLY ON A MISS. THE TICKS
                ' VALUE BECOMES THE ID THAT CACHEEXISTS LOOKS UP.
                ci.CacheItemID = System.DateTime.Now.Ticks
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(GeneralHelpers.MODID.modLastTaxFileYearType)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(GeneralHelpers.MODID.modLastTaxFileYearType)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(GeneralHelpers.MODID.modLastTaxFileYearType)

                Dim DBCN As New Connection
                Dim DBCMD As SqlClient.SqlCommand
                Dim DBDA As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim queryst As Long = System.DateTime.Now.Ticks
                'RECORD SQL TYPES ON SQLPARAMS
                ci.Parameters = ci.SQLParameters 'TEMP FIX

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A FAILED OPEN IS TURNED INTO AN EXCEPTION, SO THE GENERAL CATCH HANDS
                    ' CONNECTIONERROR TO FINALISE.
                    If Not DBCN.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DBCN.ConnectionError)
                    End If

                    DBCMD = New SqlClient.SqlCommand With {.Connection = DBCN.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    ' SQLPARAMETERS BUILDS A NEW LIST ON EACH READ, SO THIS LIST IS SEPARATE FROM
                    ' THE ONE STORED IN PARAMETERS.
                    DBCMD.Parameters.AddRange(ci.SQLParameters.ToArray)
                    DBDA.SelectCommand = DBCMD

                    dt.BeginLoadData()
                    DBDA.Fill(dt)
                    dt.EndLoadData()

                    ' EXAMPLE: WITH MAXROWS 200 AND 250 ROWS RETURNED, THE FIRST 200 ARE KEPT AND
                    ' ISMAXROWS LIMITS LATER REUSE TO EXACT ID MATCHES.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True

                        dt = (From row In dt Take ci.MaxRows).CopyToDataTable
                    End If
                    ci.MasterData = dt

                    ' ONLY A SUCCESSFUL LOAD REACHES THIS ADD. HERE THE ENTRY IS CACHED BEFORE
                    ' FINALISE IS CALLED.
                    CacheItemList.Add(ci)
                    ci.Finalise(USCN, queryst, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ci.Finalise(USCN, queryst, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(USCN, queryst, Nothing, ex, Nothing, False)
                Finally
                    DBCN?.CloseConn()
                    DBCN.Dispose()
                    DBDA.Dispose()
                End Try
                ' ON FAILURE THE UNFILTERED REQUEST ITEM IS RETURNED WITH ITS ERROR.
                If Not ci.Success Then Return ci
            End If

            ' RUNS WHENEVER THE ENTRY USED IS TRUNCATED, WHETHER IT CAME FROM THE CACHE OR A FRESH
            ' LOAD.
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            Return ci.ApplyLinq(LastTaxFileYearTypeID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem : Inherits DAL.Framework.CacheItem
    Property LastTaxFileYearTypeID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' REBUILT ON EACH READ FROM THE CURRENT ID AS A SINGLE INT INPUT PARAMETER.
            Return New List(Of SqlClient.SqlParameter) From {Helpers.ParameterHelper.CreateParameter("LastTaxFileYearTypeID", SqlDbType.Int, ParameterDirection.Input, LastTaxFileYearTypeID)}
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim LinqParams As New List(Of SqlClient.SqlParameter)
            LinqParams.AddRange(Me.SQLParameters)
            Return LinqParams
        End Get
    End Property

    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(LastTaxFileYearTypeID As Integer?)
        MyBase.New()
        Me.LastTaxFileYearTypeID = LastTaxFileYearTypeID
    End Sub

    ''' <summary>
    ''' RETURNS A NEW ITEM THAT KEEPS THIS ENTRY'S CACHE SETTINGS BUT TAKES THE REQUESTED ID. IT
    ''' GETS A NEW TABLE, SO THE CACHED MASTERDATA IS NOT CHANGED.
    ''' </summary>
    Public Function ApplyLinq(LastTaxFileYearTypeID As Integer?) As CacheItem
        Dim ci As CacheItem = New CacheItem(Me.LastTaxFileYearTypeID)
        ' THE CONSTRUCTOR GIVES IT THE CACHED ID. THIS LINE REPLACES THAT WITH THE CALLER'S ID,
        ' WHICH THE FILTER USES.
        ci.LastTaxFileYearTypeID = LastTaxFileYearTypeID
        With ci
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
        End With

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim LinqResults As IEnumerable(Of DataRow)
            Try
                ' A NULL ID KEEPS EVERY ROW. OTHERWISE ONLY ROWS WHOSE LASTTAXFILEYEARTYPEID
                ' EQUALS THE ID ARE KEPT, SO ID 4 KEEPS ONLY ROWS WITH 4. WITH NO TOLIST, THE
                ' QUERY FIRST RUNS AT THE COUNT CHECK BELOW.
                LinqResults = From row In MasterData
                              Where (ci.LastTaxFileYearTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.LASTTAXFILEYEARTYPEID) = ci.LastTaxFileYearTypeID) OrElse
                                      Not ci.LastTaxFileYearTypeID.HasValue
                              Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for LastTaxFileYearType", ex)
            End Try
            ' COPYTODATATABLE THROWS ON AN EMPTY SEQUENCE. WHEN NO ROW PASSES, CLONE GIVES AN
            ' EMPTY TABLE WITH THE SAME COLUMNS INSTEAD.
            If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
                ci.MasterData = LinqResults.CopyToDataTable
            Else
                ci.MasterData = Me.MasterData.Clone
            End If
        Else
            'NO FILTER
            ci.MasterData = Me.MasterData.Copy
        End If
        Return ci
    End Function
End Class

Public Module Fields
    ''' <summary>
    ''' COLUMN NAMES OF THE RESULT SET. THE FILTER IN THIS FILE READS ONLY LASTTAXFILEYEARTYPEID.
    ''' </summary>
    Public LASTTAXFILEYEARTYPEID As String = "LASTTAXFILEYEARTYPEID"
    Public LASTTAXFILEYEARTYPENAME As String = "LASTTAXFILEYEARTYPENAME"
    Public ISNEVEROROTHER As String = "ISNEVEROROTHER"
End Module
End Namespace
