' Carries the team leave blackout filters as a cache entry and turns them into the four
' stored-procedure parameters. It can also derive a narrowed copy of the loaded rows. ApplyLinq
' copies the filters and cache settings into a new CacheItem and filters MasterData by
' TeamLeaveBlackoutID, returning a table rather than Nothing. Fields names the result and filter
' columns used to read rows.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TeamLeaveBlackout
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Silo extensible framework"
#Region "Filter parameters"
        'Put any filter parameters appended
        Public Property TeamLeaveBlackoutID As Integer?
        Public Property FilterFromDate As Date?
        Public Property FilterLeaveYear As Integer?
        Public Property FilterToDate As Date?

#End Region

#Region "SQL and Linq parameters"
        ''' <summary>
        ''' Built anew on each read, in a fixed order whose names must match the procedure's
        ''' parameters; each nullable filter is passed in as its value.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TeamLeaveBlackoutID", SqlDbType.Int, ParameterDirection.Input, TeamLeaveBlackoutID),
                ParameterHelper.CreateParameter("FilterFromDate", SqlDbType.Date, ParameterDirection.Input, FilterFromDate),
                ParameterHelper.CreateParameter("FilterLeaveYear", SqlDbType.Int, ParameterDirection.Input, FilterLeaveYear),
                ParameterHelper.CreateParameter("FilterToDate", SqlDbType.Date, ParameterDirection.Input, FilterToDate)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same parameters as SQLParameters, so adding to it leaves the
        ''' SQL list unchanged.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parms = New List(Of SqlParameter)
                parms.AddRange(SQLParameters)
                Return parms
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        Public Sub New(TeamLeaveBlackoutID As Integer?, FilterFromDate As Date?, FilterLeaveYear As Integer?, FilterToDate As Date?)
            Me.TeamLeaveBlackoutID = TeamLeaveBlackoutID
            Me.FilterFromDate = FilterFromDate
            Me.FilterLeaveYear = FilterLeaveYear
            Me.FilterToDate = FilterToDate
        End Sub

#End Region

#Region "Apply linq"
        ''' <summary>
        ''' Reads this entry's MasterData, so the entry must already be loaded; the source item and
        ''' its table are left unchanged.
        ''' </summary>
        Public Function ApplyLinq(TeamLeaveBlackoutID As Integer?) As CacheItem
            'Create new instance and populate non filtered attributes
            Dim newCache = New CacheItem(Me.TeamLeaveBlackoutID, FilterFromDate, FilterLeaveYear, FilterToDate)

            'Populate filtered attributes
            newCache.TeamLeaveBlackoutID = TeamLeaveBlackoutID

            'Populate the cache attributes from the existing cache
            newCache.CacheItemID = CacheItemID
            newCache.CacheExpiryMins = CacheExpiryMins
            newCache.ExpiryDateTime = ExpiryDateTime
            newCache.ProcName = ProcName
            newCache.RootName = RootName
            newCache.RootDisplayName = RootDisplayName
            newCache.IsMaxRows = IsMaxRows

            'Apply any linq on the data initially based on cache parms / primary keys only etc
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim newDR As IEnumerable(Of DataRow)
                Try
                    ' When TeamLeaveBlackoutID is Nothing every row passes; given 12, only rows
                    ' whose TEAMLEAVEBLACKOUTID column is 12 remain, and rows with a null in that
                    ' column are dropped.
                    newDR = From row In MasterData
                            Where (If(TeamLeaveBlackoutID Is Nothing, True, row.Field(Of Integer?)(Fields.TEAMLEAVEBLACKOUTID) = TeamLeaveBlackoutID))
                            Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TeamLeaveBlackout", ex)
                End Try

                'If a linq has rows then return the linq or return back an empty table (not a null to save code constantly having to also check for null later)
                If newDR IsNot Nothing AndAlso newDR.Count > 0 Then
                    newCache.MasterData = newDR.CopyToDataTable
                Else
                    ' Clone copies the columns but no rows, giving an empty table with the same
                    ' schema.
                    newCache.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so changes to the result do not touch the
                ' cached table.
                newCache.MasterData = MasterData.Copy
            End If
            Return newCache
        End Function
#End Region

#End Region

#Region "Silo custom functionality"
#End Region

    End Class

    ''' <summary>
    ''' Column names used as keys when reading DataRow fields, as ApplyLinq does with
    ''' TEAMLEAVEBLACKOUTID.
    ''' </summary>
    Public Module Fields
        Public FROMDATE As String = "FROMDATE"
        Public TEAMLEAVEBLACKOUTID As String = "TEAMLEAVEBLACKOUTID"
        Public TODATE As String = "TODATE"
        'Put any filter fields appended
        Public FILTERFROMDATE As String = "FILTERFROMDATE"
        Public FILTERLEAVEYEAR As String = "FILTERLEAVEYEAR"
        Public FILTERTODATE As String = "FILTERTODATE"
    End Module
End Namespace
