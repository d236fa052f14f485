' Holds the filter values for the ProjectEfficiency list query, turns them into stored-procedure
' parameters and filters an already loaded MasterData table in memory. SQLParameters builds one
' input parameter per filter property and LinqParameters returns them in a new list. ApplyLinq
' copies this item, replaces its filter values with its arguments (DateFrom, DateTo and the cache
' metadata are kept), then keeps only the MasterData rows that pass every filter. It reads columns
' by the names in Fields and returns a new item with its own table, leaving this item and its
' MasterData unchanged.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectEfficiency_List

    ''' <summary>
    ''' MasterData, CacheItemID, ProcName and the other cache metadata used below come from the
    ''' inherited framework CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem
		''' <summary>
		''' The Boolean filters restrict rows only when True, and the nullable IDs only when they
		''' have a value. IsNotComplete and IsComplete are separate flags, and setting both keeps
		''' only rows where both columns are true.
		''' </summary>
		Public Property IsNotComplete AS Boolean
Public Property ProjectID AS Integer?
Public Property TeamMemberUID AS Integer?
Public Property TeamRoleID AS Integer?
Public Property ClientID AS Integer?
Public Property LocationID AS Integer?
Public Property OfficeID AS Integer?
Public Property OfficeID_ServiceLineID AS Integer?
''' <summary>
''' The dates are sent to the stored procedure but are not part of the ApplyLinq filter, which
''' cannot change them.
''' </summary>
Public Property DateFrom AS Date?
Public Property DateTo AS Date?
Public Property IsComplete AS Boolean
Public Property IsTeamMemberActive AS Boolean
                   
        ''' <summary>
        ''' Each read builds a new list of twelve input parameters, whose names and SQL types must
        ''' match the stored procedure's parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
          Get
          Return New List(Of SqlParameter) _
          From {
			CreateParameter("IsNotComplete", SqlDbType.Bit, ParameterDirection.Input, IsNotComplete),
CreateParameter("ProjectID", SqlDbType.int, ParameterDirection.Input, ProjectID),
CreateParameter("TeamMemberUID", SqlDbType.int, ParameterDirection.Input, TeamMemberUID),
CreateParameter("TeamRoleID", SqlDbType.int, ParameterDirection.Input, TeamRoleID),
CreateParameter("ClientID", SqlDbType.int, ParameterDirection.Input, ClientID),
CreateParameter("LocationID", SqlDbType.int, ParameterDirection.Input, LocationID),
CreateParameter("OfficeID", SqlDbType.int, ParameterDirection.Input, OfficeID),
CreateParameter("OfficeID_ServiceLineID", SqlDbType.int, ParameterDirection.Input, OfficeID_ServiceLineID),
CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete),
CreateParameter("IsTeamMemberActive", SqlDbType.Bit, ParameterDirection.Input, IsTeamMemberActive)
          }
        End Get
        End Property

        ''' <summary>
        ''' Each read builds another new list holding the parameters SQLParameters creates, so
        ''' changing it does not affect later reads.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                l.AddRange( SQLParameters)
                Return l
            End Get
        End Property

        ''' <summary>
        ''' Lets callers create an empty item and set the properties one at a time.
        ''' </summary>
        Public Sub New()
        End Sub
		
		 ''' <summary>
		 ''' Arguments are in the same order as the property declarations, which ApplyLinq relies on
		 ''' when it copies this item.
		 ''' </summary>
		 Public Sub New(IsNotComplete AS Boolean, ProjectID AS Integer?, TeamMemberUID AS Integer?, TeamRoleID AS Integer?, ClientID AS Integer?, LocationID AS Integer?, OfficeID AS Integer?, OfficeID_ServiceLineID AS Integer?, DateFrom AS Date?, DateTo AS Date?, IsComplete AS Boolean, IsTeamMemberActive AS Boolean       )
		Me.IsNotComplete =  IsNotComplete
		Me.ProjectID =  ProjectID
		Me.TeamMemberUID =  TeamMemberUID
		Me.TeamRoleID =  TeamRoleID
		Me.ClientID =  ClientID
		Me.LocationID =  LocationID
		Me.OfficeID =  OfficeID
		Me.OfficeID_ServiceLineID =  OfficeID_ServiceLineID
		Me.DateFrom =  DateFrom
		Me.DateTo =  DateTo
		Me.IsComplete =  IsComplete
		Me.IsTeamMemberActive =  IsTeamMemberActive
		End Sub
		
        ''' <summary>
        ''' Example: ProjectID = 5, every other ID Nothing and all flags False keeps only rows whose
        ''' PROJECTID is 5. Adding IsComplete = True also drops rows whose ISCOMPLETE is false.
        ''' </summary>
        Public Function ApplyLinq _
        (IsNotComplete As Boolean, ProjectID As Integer?, TeamMemberUID As Integer?, TeamRoleID As Integer?, ClientID As Integer?, LocationID As Integer?, OfficeID As Integer?, OfficeID_ServiceLineID As Integer?, 
         IsComplete As Boolean, IsTeamMemberActive As Boolean)             As CacheItem

            ' Copying through the constructor carries over DateFrom and DateTo, which are not
            ' among this method's arguments.
            Dim LinqCachedItem As New CacheItem(Me.IsNotComplete, Me.ProjectID, Me.TeamMemberUID, Me.TeamRoleID, Me.ClientID, Me.LocationID, Me.OfficeID, Me.OfficeID_ServiceLineID, Me.DateFrom, Me.DateTo, Me.IsComplete, Me.IsTeamMemberActive)
    
		 LinqCachedItem.IsNotComplete = IsNotComplete
LinqCachedItem.ProjectID = ProjectID
LinqCachedItem.TeamMemberUID = TeamMemberUID
LinqCachedItem.TeamRoleID = TeamRoleID
LinqCachedItem.ClientID = ClientID
LinqCachedItem.LocationID = LocationID
LinqCachedItem.OfficeID = OfficeID
LinqCachedItem.OfficeID_ServiceLineID = OfficeID_ServiceLineID
LinqCachedItem.IsComplete = IsComplete
LinqCachedItem.IsTeamMemberActive = IsTeamMemberActive
' The result keeps this item's cache identity, expiry and procedure details, so it stands for the
' same cached query.
LinqCachedItem.CacheItemID = Me.CacheItemID
LinqCachedItem.CacheExpiryMins = Me.CacheExpiryMins
LinqCachedItem.ExpiryDateTime = Me.ExpiryDateTime
LinqCachedItem.ProcName = Me.ProcName
LinqCachedItem.RootName = Me.RootName
LinqCachedItem.RootDisplayName = Me.RootDisplayName
LinqCachedItem.IsMaxRows = Me.IsMaxRows

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim LinqRows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing ID matches every row. A False flag means no restriction, so a
                    ' False flag cannot select rows where that column is false. For example,
                    ' IsComplete = False and IsNotComplete = False returns both complete and
                    ' incomplete rows. When an ID filter is set, rows with a NULL in that column
                    ' compare as Nothing and are excluded. ToList reads the rows inside this Try,
                    ' so errors from row.Field are wrapped by the catch below.
                    LinqRows = From row In Me.MasterData
               Where (
                    (LinqCachedItem.IsNotComplete = False OrElse (LinqCachedItem.IsNotComplete AndAlso row.Field(Of Boolean)(Fields.ISNOTCOMPLETE))) _
                ANDALSO (LinqCachedItem.ProjectID Is Nothing OrElse (LinqCachedItem.ProjectID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.PROJECTID) = LinqCachedItem.ProjectID)) _
                ANDALSO (LinqCachedItem.TeamMemberUID Is Nothing OrElse (LinqCachedItem.TeamMemberUID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.TEAMMEMBERUID) = LinqCachedItem.TeamMemberUID)) _
                ANDALSO (LinqCachedItem.TeamRoleID Is Nothing OrElse (LinqCachedItem.TeamRoleID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.TEAMROLEID) = LinqCachedItem.TeamRoleID)) _
                ANDALSO (LinqCachedItem.ClientID Is Nothing OrElse (LinqCachedItem.ClientID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CLIENTID) = LinqCachedItem.ClientID)) _
                ANDALSO (LinqCachedItem.LocationID Is Nothing OrElse (LinqCachedItem.LocationID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.LOCATIONID) = LinqCachedItem.LocationID)) _
                ANDALSO (LinqCachedItem.OfficeID Is Nothing OrElse (LinqCachedItem.OfficeID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.OFFICEID) = LinqCachedItem.OfficeID)) _
                ANDALSO (LinqCachedItem.OfficeID_ServiceLineID Is Nothing OrElse (LinqCachedItem.OfficeID_ServiceLineID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.OFFICEID_SERVICELINEID) = LinqCachedItem.OfficeID_ServiceLineID)) _
                ANDALSO (LinqCachedItem.IsComplete = False OrElse (LinqCachedItem.IsComplete AndAlso row.Field(Of Boolean)(Fields.ISCOMPLETE))) _
                ANDALSO (LinqCachedItem.IsTeamMemberActive = False OrElse (LinqCachedItem.IsTeamMemberActive AndAlso row.Field(Of Boolean)(Fields.ISTEAMMEMBERACTIVE))) _
               )
              Select row
                    LinqRows = LinqRows.ToList()
                Catch linqEx As Exception
                    Throw New Exception("Linq filtering exception for ProjectEfficiency_List", linqEx)
                End Try

                ' CopyToDataTable throws on an empty sequence, hence the Count check. Both read
                ' the rows already listed.
                If Not LinqRows Is Nothing AndAlso LinqRows.Count > 0 Then
                    ' CopyToDataTable builds a new table with the source table's schema from the
                    ' matching rows.
                    LinqCachedItem.MasterData = LinqRows.CopyToDataTable
                Else
                    ' Clone copies only the schema, so callers get the expected columns with zero
                    ' rows instead of Nothing.
                    LinqCachedItem.MasterData = Me.MasterData.Clone     'No rows
                End If

            Else            'No filter at all
                ' Copy duplicates both schema and rows, so later changes to the result do not
                ' reach this item's MasterData.
                LinqCachedItem.MasterData = Me.MasterData.Copy
            End If	

            Return LinqCachedItem
        End Function

    End Class

End Namespace
