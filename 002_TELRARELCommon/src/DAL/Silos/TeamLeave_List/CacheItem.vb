' Holds one cached set of team leave rows along with the filter values that produced it, and
' derives narrower views of those rows without going back to the database. The filter properties
' feed SQLParameters, which turns them into stored procedure input parameters. ApplyLinq builds a
' new item that carries the requested filters and this item's cache metadata, then filters this
' item's MasterData rows in memory into the new item. The Fields module supplies the column names
' the filter reads, so those names must match the columns in MasterData.
Option Explicit On
Option Strict On

Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TeamLeave_List

    ''' <summary>
    ''' Adds the team leave filters to the shared cache item. MasterData must already hold a table
    ''' before ApplyLinq is called, because ApplyLinq only reads it and never loads it.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Private Fields "

        ''' <summary>
        ''' A nullable filter left as Nothing places no condition on its column in ApplyLinq; any
        ''' value keeps only rows whose column equals it.
        ''' </summary>
        Private _LeaveTypeID As Integer?
        Private _LocationID As Integer?
        Private _TeamMemberUID As Integer?
        ''' <summary>
        ''' These two flags filter in one direction only. False leaves the column unchecked, and
        ''' True keeps only rows whose column is True, so there is no way to ask for rows where the
        ''' column is False.
        ''' </summary>
        Private _IsApproved As Boolean
        Private _IsNotApproved As Boolean
        Private _LeaveYear As Integer?
        Private _JobTitleID As Integer?
        ''' <summary>
        ''' The filter dates go to the stored procedure through SQLParameters but are never tested
        ''' against rows in ApplyLinq, which copies them unchanged from the source item.
        ''' </summary>
        Private _FilterFromDate As DateTime?
        Private _FilterToDate As DateTime?
        Private _LeaveApproverUID As Integer?

#End Region

#Region " Public Properties "

        Public Property LeaveTypeID As Integer?
            Get
                Return _LeaveTypeID
            End Get
            Set(ByVal Value As Integer?)
                _LeaveTypeID = Value
            End Set
        End Property

        Public Property LocationID As Integer?
            Get
                Return _LocationID
            End Get
            Set(ByVal Value As Integer?)
                _LocationID = Value
            End Set
        End Property

        Public Property TeamMemberUID As Integer?
            Get
                Return _TeamMemberUID
            End Get
            Set(ByVal Value As Integer?)
                _TeamMemberUID = Value
            End Set
        End Property

        Public Property IsApproved As Boolean
            Get
                Return _IsApproved
            End Get
            Set(ByVal Value As Boolean)
                _IsApproved = Value
            End Set
        End Property

        Public Property IsNotApproved As Boolean
            Get
                Return _IsNotApproved
            End Get
            Set(ByVal Value As Boolean)
                _IsNotApproved = Value
            End Set
        End Property

        Public Property LeaveYear As Integer?
            Get
                Return _LeaveYear
            End Get
            Set(ByVal Value As Integer?)
                _LeaveYear = Value
            End Set
        End Property

        Public Property JobTitleID As Integer?
            Get
                Return _JobTitleID
            End Get
            Set(ByVal Value As Integer?)
                _JobTitleID = Value
            End Set
        End Property

        Public Property FilterFromDate As DateTime?
            Get
                Return _FilterFromDate
            End Get
            Set(ByVal Value As DateTime?)
                _FilterFromDate = Value
            End Set
        End Property

        Public Property FilterToDate As DateTime?
            Get
                Return _FilterToDate
            End Get
            Set(ByVal Value As DateTime?)
                _FilterToDate = Value
            End Set
        End Property

        Public Property LeaveApproverUID As Integer?
            Get
                Return _LeaveApproverUID
            End Get
            Set(ByVal Value As Integer?)
                _LeaveApproverUID = Value
            End Set
        End Property

#End Region

#Region " Parameters "

        ''' <summary>
        ''' Each read builds new SqlParameter objects, one per filter in a fixed order. A
        ''' SqlParameter can belong to only one command's collection at a time, so a fresh list can
        ''' be handed to each command without a clash.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                CreateParameter("LeaveTypeID", SqlDbType.Int, ParameterDirection.Input, LeaveTypeID),
                CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                CreateParameter("IsApproved", SqlDbType.Bit, ParameterDirection.Input, IsApproved),
                CreateParameter("IsNotApproved", SqlDbType.Bit, ParameterDirection.Input, IsNotApproved),
                CreateParameter("LeaveYear", SqlDbType.Int, ParameterDirection.Input, LeaveYear),
                CreateParameter("JobTitleID", SqlDbType.Int, ParameterDirection.Input, JobTitleID),
                CreateParameter("FilterFromDate", SqlDbType.Date, ParameterDirection.Input, FilterFromDate),
                CreateParameter("FilterToDate", SqlDbType.Date, ParameterDirection.Input, FilterToDate),
                CreateParameter("LeaveApproverUID", SqlDbType.Int, ParameterDirection.Input, LeaveApproverUID)
            }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list filled from a new SQLParameters read, so a caller can change
        ''' this list without touching the parameters another caller holds.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Leaves every nullable filter as Nothing and both flags False, which ApplyLinq reads as
        ''' no filtering at all.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal LeaveTypeID As Integer?, ByVal LocationID As Integer?, ByVal TeamMemberUID As Integer?, ByVal IsApproved As Boolean, ByVal IsNotApproved As Boolean, ByVal LeaveYear As Integer?, ByVal JobTitleID As Integer?, ByVal FilterFromDate As DateTime?, ByVal FilterToDate As DateTime?, ByVal LeaveApproverUID As Integer?)

            Me.LeaveTypeID = LeaveTypeID
            Me.LocationID = LocationID
            Me.TeamMemberUID = TeamMemberUID
            Me.IsApproved = IsApproved
            Me.IsNotApproved = IsNotApproved
            Me.LeaveYear = LeaveYear
            Me.JobTitleID = JobTitleID
            Me.FilterFromDate = FilterFromDate
            Me.FilterToDate = FilterToDate
            Me.LeaveApproverUID = LeaveApproverUID

        End Sub

        ''' <summary>
        ''' The arguments replace this item's filters in the returned item; no date arguments are
        ''' taken. The source item and its MasterData are left unchanged, so one cached item can
        ''' serve many narrower requests.
        ''' </summary>
        Public Function ApplyLinq(ByVal LeaveTypeID As Integer?, ByVal LocationID As Integer?, ByVal TeamMemberUID As Integer?, ByVal IsApproved As Boolean, ByVal IsNotApproved As Boolean, ByVal LeaveYear As Integer?, ByVal JobTitleID As Integer?, ByVal LeaveApproverUID As Integer?) As CacheItem

            ' The constructor first copies this item's filters, then the With block overwrites
            ' them with the arguments, so only FilterFromDate and FilterToDate keep this item's
            ' values. The ID, expiry, procedure and root names and IsMaxRows are carried over so
            ' the result reports the same cache entry.
            Dim cacheItemL As New CacheItem(Me.LeaveTypeID, Me.LocationID, Me.TeamMemberUID, Me.IsApproved, Me.IsNotApproved, Me.LeaveYear, Me.JobTitleID, FilterFromDate, FilterToDate, Me.LeaveApproverUID) With {
            .LeaveTypeID = LeaveTypeID,
            .LocationID = LocationID,
            .TeamMemberUID = TeamMemberUID,
            .IsApproved = IsApproved,
            .IsNotApproved = IsNotApproved,
            .LeaveYear = LeaveYear,
            .JobTitleID = JobTitleID,
            .LeaveApproverUID = LeaveApproverUID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

            ' As built here, the list always holds ten parameters, one per filter property.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                ' ToList runs the Where clause inside the Try, once; Count and CopyToDataTable
                ' read the listed rows.
                Dim filteredDataTable As IEnumerable(Of DataRow)
                ' Each filter term yields True when its filter is unset. Example: LeaveTypeID = 3
                ' and IsApproved = True, with everything else unset, keeps only rows where
                ' LEAVETYPEID is 3 and ISAPPROVED is True. A row whose column is null fails any
                ' filter that is set, because the lifted comparison gives Nothing and the Where
                ' clause drops it. Reading a null ISAPPROVED or ISNOTAPPROVED as Boolean throws,
                ' but only while that flag is True.
                Try
                    ' Apply the column filters.
                    filteredDataTable = From row In MasterData.AsEnumerable
                                        Where _
                    If(cacheItemL.LeaveTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.LEAVETYPEID) = cacheItemL.LeaveTypeID) _
                    AndAlso If(cacheItemL.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItemL.LocationID) _
                    AndAlso If(cacheItemL.TeamMemberUID Is Nothing, True, row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = cacheItemL.TeamMemberUID) _
                    AndAlso If(cacheItemL.IsApproved, cacheItemL.IsApproved AndAlso row.Field(Of Boolean)(Fields.ISAPPROVED), True) _
                    AndAlso If(cacheItemL.IsNotApproved, cacheItemL.IsNotApproved AndAlso row.Field(Of Boolean)(Fields.ISNOTAPPROVED), True) _
                    AndAlso If(cacheItemL.LeaveYear Is Nothing, True, row.Field(Of Integer?)(Fields.LEAVEYEAR) = cacheItemL.LeaveYear) _
                    AndAlso If(cacheItemL.JobTitleID Is Nothing, True, row.Field(Of Integer?)(Fields.JOBTITLEID) = cacheItemL.JobTitleID) _
                    AndAlso If(cacheItemL.LeaveApproverUID Is Nothing, True, row.Field(Of Integer?)(Fields.LEAVEAPPROVERUID) = cacheItemL.LeaveApproverUID)
                    Select row
                    filteredDataTable = filteredDataTable.ToList()

                Catch ex As Exception
                    ' Wraps errors raised while building the query or reading its rows.
                    Throw New Exception("Linq filtering exception for TeamLeave_List", ex)
                End Try

                ' Precautionary check: if the LINQ query returns no rows, we use an empty copy of the MasterData structure.
                If filteredDataTable IsNot Nothing AndAlso filteredDataTable.Count > 0 Then
                    ' CopyToDataTable throws when the sequence has no rows, which is why it is
                    ' reached only after the count check. It builds a new table, so the cached
                    ' MasterData is not shared.
                    cacheItemL.MasterData = filteredDataTable.CopyToDataTable
                Else
                    ' Clone copies the columns but no rows, so a request that matches nothing
                    ' still returns a table with the expected schema.
                    cacheItemL.MasterData = MasterData.Clone()
                End If

            Else

                ' Make a copy of the master data so that any column changes do not affect the original cached object.
                cacheItemL.MasterData = MasterData.Copy()

            End If

            ' The result is a separate object from the cached item, so a caller may change its
            ' MasterData without touching the cache.
            Return cacheItemL

        End Function

    End Class

    ''' <summary>
    ''' Column names looked up in MasterData rows, each equal to its own member name. ApplyLinq
    ''' reads the ID, year, approver and approval columns. Renaming a column in the stored
    ''' procedure's result set needs the same change here, or the row lookups fail inside the
    ''' wrapped filter.
    ''' </summary>
    Public Module Fields


        Public APPROVEDDATETIME As String = "APPROVEDDATETIME"
        Public FROMDATE As String = "FROMDATE"
        Public LEAVETYPEID As String = "LEAVETYPEID"
        Public LOCATIONID As String = "LOCATIONID"
        Public REQUESTDATE As String = "REQUESTDATE"
        Public TEAMLEAVEID As String = "TEAMLEAVEID"
        Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
        Public TODATE As String = "TODATE"
        Public LEAVETYPENAME As String = "LEAVETYPENAME"
        Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
        Public APPROVEDBYUSERDISPLAYNAME As String = "APPROVEDBYUSERDISPLAYNAME"
        Public ISAPPROVED As String = "ISAPPROVED"
        Public ISNOTAPPROVED As String = "ISNOTAPPROVED"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public HOLIDAYNAME As String = "HOLIDAYNAME"
        Public WORKINGDAYCOUNT As String = "WORKINGDAYCOUNT"
        Public LEAVEYEAR As String = "LEAVEYEAR"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public JOBTITLEID As String = "JOBTITLEID"
        Public JOBTITLENAME As String = "JOBTITLENAME"
        Public ISBLACKOUT As String = "ISBLACKOUT"
        Public FILTERFROMDATE As String = "FILTERFROMDATE"
        Public FILTERTODATE As String = "FILTERTODATE"
        Public LEAVEAPPROVERUSERDISPLAYNAME As String = "LEAVEAPPROVERUSERDISPLAYNAME"
        Public LEAVEAPPROVERUID As String = "LEAVEAPPROVERUID"
        Public ALTERNATIVELEAVEAPPROVERUID As String = "ALTERNATIVELEAVEAPPROVERUID"
        Public NOOFHOURS As String = "NOOFHOURS"


    End Module

End Namespace
