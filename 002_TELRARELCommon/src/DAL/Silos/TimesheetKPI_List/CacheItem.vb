' Holds the parameters of one TimesheetKPI_List query together with its cached result table, and
' turns those parameters into SQL parameters for the stored procedure. ApplyLinq derives a new
' item from an already cached one. It keeps the source's date range and cache metadata, replaces
' the five other filters with the caller's values, and filters the cached MasterData rows in
' memory.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data

Namespace DAL.Silos.TimesheetKPI_List
  Public Class CacheItem
    Inherits Framework.CacheItem


#Region "properties"

#Region "sp"

    ''' <summary>
    ''' ApplyLinq copies DateFrom and DateTo from the source item unchanged, so in-memory filtering
    ''' can narrow the rows but never moves the date range.
    ''' </summary>
    Public Property [DateFrom] As [Nullable](Of [DateTime])

    Public Property [DateTo] As [Nullable](Of [DateTime])

    ''' <summary>
    ''' When False, ApplyLinq applies no filter for this flag; when True, it keeps only rows whose
    ''' ISMISSINGHOURS column is True.
    ''' </summary>
    Public Property [IsMissingHours] As Boolean

    ''' <summary>
    ''' For this and the other nullable IDs, Nothing means ApplyLinq applies no filter on that
    ''' column.
    ''' </summary>
    Public Property [JobTitleGroupID] As [Nullable](Of [Int32])

    Public Property [LocationID] As [Nullable](Of [Int32])

    Public Property [ParentUserGroupID] As [Nullable](Of [Int32])

    Public Property [TeamMemberUID] As [Nullable](Of [Int32])


#End Region

    ''' <summary>
    ''' Builds a new list on every read, with one named input parameter per sp property; the dates
    ''' are sent as SQL Date and the flag as Bit.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {
          ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom),
          ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo),
          ParameterHelper.CreateParameter("IsMissingHours", SqlDbType.Bit, ParameterDirection.Input, Me.IsMissingHours),
          ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, Me.JobTitleGroupID),
          ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
          ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ParentUserGroupID),
          ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, Me.TeamMemberUID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list that holds the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim ret As New List(Of SqlClient.SqlParameter)
        ret.AddRange(Me.SQLParameters)

        Return ret
      End Get
    End Property


#End Region


    Public Sub New()
    End Sub


    Public Sub New(
      ByVal DateFrom As [Nullable](Of [DateTime]),
      ByVal DateTo As [Nullable](Of [DateTime]),
      ByVal IsMissingHours As Boolean,
      ByVal JobTitleGroupID As [Nullable](Of [Int32]),
      ByVal LocationID As [Nullable](Of [Int32]),
      ByVal ParentUserGroupID As [Nullable](Of [Int32]),
      ByVal TeamMemberUID As [Nullable](Of [Int32])
    )
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.IsMissingHours = IsMissingHours
      Me.JobTitleGroupID = JobTitleGroupID
      Me.LocationID = LocationID
      Me.ParentUserGroupID = ParentUserGroupID
      Me.TeamMemberUID = TeamMemberUID
    End Sub

    Public Function ApplyLinq(
      IsMissingHours As Boolean,
      JobTitleGroupID As [Nullable](Of [Int32]),
      LocationID As [Nullable](Of [Int32]),
      ParentUserGroupID As [Nullable](Of [Int32]),
      TeamMemberUID As [Nullable](Of [Int32])
    ) As CacheItem

      ' Starts from a full copy of this item's filters, then overwrites everything but the dates
      ' with the arguments.
      Dim ret As New CacheItem(
        Me.DateFrom,
        Me.DateTo,
        Me.IsMissingHours,
        Me.JobTitleGroupID,
        Me.LocationID,
        Me.ParentUserGroupID,
        Me.TeamMemberUID
      )

      ret.IsMissingHours = IsMissingHours
      ret.JobTitleGroupID = JobTitleGroupID
      ret.LocationID = LocationID
      ret.ParentUserGroupID = ParentUserGroupID
      ret.TeamMemberUID = TeamMemberUID

      ' Copying the metadata gives the derived item the same cache ID, expiry and procedure name
      ' as its source.
      ret.CacheItemID = Me.CacheItemID
      ret.CacheExpiryMins = Me.CacheExpiryMins
      ret.ExpiryDateTime = Me.ExpiryDateTime
      ret.ProcName = Me.ProcName
      ret.RootName = Me.RootName
      ret.RootDisplayName = Me.RootDisplayName
      ret.IsMaxRows = Me.IsMaxRows

      'apply linq filtering
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim filtered As IEnumerable(Of DataRow)
        Try
          ' Each clause passes when its filter is unset. For example, IsMissingHours False,
          ' LocationID 3 and the other IDs Nothing keeps only rows whose LOCATIONID is 3. The
          ' query is deferred, so the rows are read when Count and CopyToDataTable enumerate it
          ' below.
          filtered = (
            From row In Me.MasterData.AsEnumerable
            Where
           (ret.IsMissingHours = False OrElse
              (ret.IsMissingHours AndAlso row.Field(Of [Boolean])(Fields.ISMISSINGHOURS))) _
           AndAlso (ret.JobTitleGroupID Is Nothing OrElse (ret.JobTitleGroupID IsNot Nothing AndAlso row.Field(Of [Nullable](Of [Int32]))(Fields.JOBTITLEGROUPID) = ret.JobTitleGroupID)) _
           AndAlso (ret.LocationID Is Nothing OrElse (ret.LocationID IsNot Nothing AndAlso row.Field(Of [Nullable](Of [Int32]))(Fields.LOCATIONID) = ret.LocationID)) _
           AndAlso (ret.ParentUserGroupID Is Nothing OrElse (ret.ParentUserGroupID IsNot Nothing AndAlso row.Field(Of [Nullable](Of [Int32]))(Fields.PARENTUSERGROUPID) = ret.ParentUserGroupID)) _
           AndAlso (ret.TeamMemberUID Is Nothing OrElse (ret.TeamMemberUID IsNot Nothing AndAlso row.Field(Of [Nullable](Of [Int32]))(Fields.TEAMMEMBERUID) = ret.TeamMemberUID))
             Select row
          )
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TimesheetKPI_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result instead becomes Clone:
        ' MasterData's columns with no rows.
        If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
          ret.MasterData = filtered.CopyToDataTable
        Else
          ret.MasterData = Me.MasterData.Clone
        End If

      Else

        ' Copy duplicates both the schema and the rows, so the derived item does not share a
        ' DataTable with its source.
        ret.MasterData = Me.MasterData.Copy

      End If

      Return ret

    End Function


  End Class
End Namespace
