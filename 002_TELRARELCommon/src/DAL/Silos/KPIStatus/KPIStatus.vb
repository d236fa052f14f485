' LOADS ROWS FROM THE USP_GETKPISTATUS STORED PROCEDURE AND SERVES THEM THROUGH A CACHE HELD BY
' EACH API INSTANCE. GET FIRST SWEEPS EXPIRED ENTRIES OUT OF CACHEITEMLIST, THEN REUSES THE NEWEST
' ENTRY THAT CAN ANSWER THE ISROLE REQUEST. IF NO ENTRY FITS, IT RUNS THE PROCEDURE, CAPS THE ROWS
' AT MAXROWS AND CACHES THE RESULT. A HIT OR A FRESH LOAD IS THEN PASSED TO CACHEITEM.APPLYLINQ,
' WHICH BUILDS A NEW ITEM WITH ITS OWN FILTERED TABLE. A FAILED LOAD RETURNS THE UNCACHED REQUEST
' ITEM, WITH THE ERROR PASSED TO FINALISE.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.KPIStatus
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' SHARED BY EVERY GET CALL ON THIS INSTANCE. ENTRIES ARE ADDED ONLY AFTER A SUCCESSFUL QUERY
    ''' AND ARE DROPPED ONLY BY THE EXPIRY SWEEP IN GET.
    ''' </summary>
    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "KPIStatus"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' TRUE ONLY WHEN EXACTLY ONE ENTRY HAS THIS ID, SO TWO ENTRIES SHARING A TICKS VALUE
            ' READ AS FALSE.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ByVal IsRole As Boolean = False) As CacheItem
        ' STARTS AS THE REQUEST ITEM. A CACHE HIT REPLACES IT, AND A MISS FILLS IT FROM THE
        ' DATABASE BELOW.
        Dim ci As New CacheItem(IsRole)
        ci.ProcName = "usp_GetKPIStatus"
        With ci
            .RootName = "KPIStatus"
            .RootDisplayName = "KPIStatus"
        End With
        Dim USCN As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'TIDY OUT EXPIRED ITEMS 
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' EACH PASS TAKES ONE ENTRY AND PUTS IT BACK ONLY IF IT HAS NOT EXPIRED. THE LOOP
                ' COUNT IS FIXED WHEN THE LOOP STARTS, SO EACH ENTRY PRESENT THEN IS CHECKED ONCE.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            'FIND FIRST VALID ENTRY ON ITEM
            For Each item In From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending
                ' A TRUNCATED ENTRY MAY LACK ROWS, SO IT IS REUSED ONLY WHEN EXACTMATCH ACCEPTS
                ' ITS ISROLE. AN UNTRUNCATED ENTRY CACHED WITH ISROLE FALSE HOLDS EVERY ROW, SO IT
                ' CAN ALSO SERVE AN ISROLE TRUE REQUEST, AND APPLYLINQ THEN NARROWS THE ROWS.
                If item.IsMaxRows Then
                    'WE MUST MATCH FULLY
                    If GeneralHelpers.ExactMatch(item.IsRole, IsRole) Then
                        'MATCH
                        ci = item
                        Exit For
                    End If
                Else
                    'NON MAXROWS - ALLOW ANY MATCH AGAINST NULL
                    If Not item.IsRole OrElse item.IsRole = IsRole Then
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
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(GeneralHelpers.MODID.modKPIStatus)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(GeneralHelpers.MODID.modKPIStatus)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(GeneralHelpers.MODID.modKPIStatus)

                Dim DBCN As New Connection
                Dim DBCMD As SqlClient.SqlCommand
                Dim DBDA As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim queryst As Long = System.DateTime.Now.Ticks
                'RECORD SQL TYPES ON SQLPARAMS
                ci.Parameters = ci.SQLParameters 'TEMP FIX

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A FAILED OPEN IS TURNED INTO AN EXCEPTION, SO THE GENERAL CATCH BELOW HANDS
                    ' CONNECTIONERROR TO FINALISE.
                    If Not DBCN.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DBCN.ConnectionError)
                    End If

                    DBCMD = New SqlClient.SqlCommand With {.Connection = DBCN.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    ' SQLPARAMETERS BUILDS A NEW LIST ON EACH READ, SO THIS LIST IS SEPARATE FROM
                    ' THE ONE STORED IN PARAMETERS ABOVE.
                    DBCMD.Parameters.AddRange(ci.SQLParameters.ToArray)
                    DBDA.SelectCommand = DBCMD

                    ' THE LOAD SUSPENDS NOTIFICATIONS, INDEX UPKEEP AND CONSTRAINT CHECKS UNTIL
                    ' ENDLOADDATA, WHICH CAN THROW IF THE LOADED ROWS BREAK A CONSTRAINT.
                    dt.BeginLoadData()
                    DBDA.Fill(dt)
                    dt.EndLoadData()

                    ' EXAMPLE: WITH MAXROWS 500 AND 620 ROWS RETURNED, THE FIRST 500 ARE KEPT AND
                    ' THE ENTRY IS MARKED ISMAXROWS. LATER CALLS CAN THEN REUSE IT ONLY ON AN
                    ' EXACT MATCH.
                    If dt.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True

                        dt = (From row In dt Take ci.MaxRows).CopyToDataTable
                    End If
                    ci.MasterData = dt

                    ci.Finalise(USCN, queryst, Nothing, Nothing, Nothing, False)
                    ' ONLY A SUCCESSFUL LOAD REACHES THIS ADD. EACH CATCH BELOW HANDS ITS SQL OR
                    ' GENERAL EXCEPTION TO FINALISE IN A SEPARATE ARGUMENT AND CACHES NOTHING.
                    CacheItemList.Add(ci)
                Catch ex As SqlClient.SqlException
                    ci.Finalise(USCN, queryst, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(USCN, queryst, Nothing, ex, Nothing, False)
                Finally
                    DBCN?.CloseConn()
                    DBCN.Dispose()
                    DBDA.Dispose()
                End Try
                ' ON FAILURE THE UNFILTERED REQUEST ITEM IS RETURNED, AND THE OUTER FINALLY STILL
                ' HIDES THE HOURGLASS.
                If Not ci.Success Then Return ci
            End If

            ' RUNS WHENEVER THE ENTRY USED IS TRUNCATED, WHETHER IT CAME FROM THE CACHE OR A FRESH
            ' LOAD.
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            Return ci.ApplyLinq(IsRole)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem : Inherits DAL.Framework.CacheItem
    Property IsRole As Boolean
    ''' <summary>
    ''' REBUILT ON EACH READ FROM THE CURRENT ISROLE AS A SINGLE BIT INPUT PARAMETER.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {Helpers.ParameterHelper.CreateParameter("IsRole", SqlDbType.Bit, ParameterDirection.Input, IsRole)}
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
    Public Sub New(IsRole As Boolean)
        MyBase.New()
        Me.IsRole = IsRole
    End Sub

    ''' <summary>
    ''' RETURNS A NEW ITEM THAT KEEPS THIS ENTRY'S CACHE SETTINGS BUT TAKES THE REQUESTED ISROLE. IT
    ''' GETS A NEW TABLE, SO THE CACHED MASTERDATA IS NOT CHANGED.
    ''' </summary>
    Public Function ApplyLinq(IsRole As Boolean) As CacheItem
        Dim ci As CacheItem = New CacheItem(Me.IsRole)
        ' THE CONSTRUCTOR GIVES IT THE CACHED ISROLE. THIS LINE REPLACES THAT WITH THE CALLER'S
        ' VALUE, WHICH THE FILTER BELOW USES.
        ci.IsRole = IsRole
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
            ' ISROLE FALSE KEEPS EVERY ROW, AND ISROLE TRUE KEEPS ONLY ROWS WHOSE ISROLE COLUMN IS
            ' TRUE.
            Try
                ' TOLIST RUNS THE QUERY HERE. AN ERROR READING A ROW, SUCH AS A NULL
                ' ISROLE WHEN ISROLE IS TRUE, IS WRAPPED BY THE CATCH BELOW.
                LinqResults = From row In MasterData
                              Where (Not ci.IsRole OrElse (ci.IsRole AndAlso row.Field(Of Boolean)(Fields.ISROLE)))
                              Select row
                LinqResults = LinqResults.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for KPIStatus", ex)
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
    ''' COLUMN NAMES OF THE RESULT SET. THE FILTER IN THIS FILE READS ONLY ISROLE.
    ''' </summary>
    Public KPISTATUSID As String = "KPISTATUSID"
    Public KPISTATUSNAME As String = "KPISTATUSNAME"
    Public ISROLE As String = "ISROLE"
End Module
End Namespace
