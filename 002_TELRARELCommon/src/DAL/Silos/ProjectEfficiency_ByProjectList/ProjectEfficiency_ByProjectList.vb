' Holds the parameter set for one cached ProjectEfficiency_ByProjectList result and can narrow
' that result in memory. The eleven filter values on CacheItem are turned into SqlParameters for
' the database call. ApplyLinq takes an item whose MasterData is already loaded, copies its values
' and base cache settings into a new item, and keeps only the rows that match the nine values it
' is given. The Fields module supplies the column names the filter reads. The source item and its
' table are left unchanged, and the caller gets a new CacheItem with its own table.
Imports TELRAREL.Common.DAL.Caching
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Interfaces
Imports TELRAREL.Common.DAL.Utilities
Imports TELRAREL.Common.DAL.Utilities.Extensions

Namespace DAL.Silos.ProjectEfficiency_ByProjectList

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Property Declarations"

        ''' <summary>
        ''' Nullable IDs act as optional filters: when the same value is passed to ApplyLinq,
        ''' Nothing adds no condition on the matching column.
        ''' </summary>
        Private _ClientID As Integer?
         
        Public Property ClientID() As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean flags are opt-in filters in ApplyLinq: False adds no condition, and True keeps
        ''' only rows whose ISNOTCOMPLETE column is true. No flag value can select rows where the
        ''' column is false.
        ''' </summary>
        Private _IsNotComplete As Boolean
         
        Public Property IsNotComplete() As Boolean
            Get
                Return _IsNotComplete
            End Get
            Set(value As Boolean)
                _IsNotComplete = value
            End Set
        End Property

        Private _LocationID As Integer?
         
        Public Property LocationID() As Integer?
            Get
                Return _LocationID
            End Get
            Set(value As Integer?)
                _LocationID = value
            End Set
        End Property

        Private _OfficeID As Integer?
         
        Public Property OfficeID() As Integer?
            Get
                Return _OfficeID
            End Get
            Set(value As Integer?)
                _OfficeID = value
            End Set
        End Property

        Private _OfficeID_ServiceLineID As Integer?
         
        Public Property OfficeID_ServiceLineID() As Integer?
            Get
                Return _OfficeID_ServiceLineID
            End Get
            Set(value As Integer?)
                _OfficeID_ServiceLineID = value
            End Set
        End Property

        Private _ProjectID As Integer?
         
        Public Property ProjectID() As Integer?
            Get
                Return _ProjectID
            End Get
            Set(value As Integer?)
                _ProjectID = value
            End Set
        End Property

        Private _TeamMemberUID As Integer?
         
        Public Property TeamMemberUID() As Integer?
            Get
                Return _TeamMemberUID
            End Get
            Set(value As Integer?)
                _TeamMemberUID = value
            End Set
        End Property

        ''' <summary>
        ''' DateFrom and DateTo go to SQL as Date parameters, but ApplyLinq never filters on them,
        ''' so a narrowed item keeps the dates of its source.
        ''' </summary>
        Private _DateFrom As DateTime?
         
        Public Property DateFrom() As DateTime?
            Get
                Return _DateFrom
            End Get
            Set(value As DateTime?)
                _DateFrom = value
            End Set
        End Property

        Private _DateTo As DateTime?
         
        Public Property DateTo() As DateTime?
            Get
                Return _DateTo
            End Get
            Set(value As DateTime?)
                _DateTo = value
            End Set
        End Property

        ''' <summary>
        ''' IsComplete and IsNotComplete are independent flags. Passing True for both to ApplyLinq
        ''' keeps only rows where both columns are true.
        ''' </summary>
        Private _IsComplete As Boolean
         
        Public Property IsComplete() As Boolean
            Get
                Return _IsComplete
            End Get
            Set(value As Boolean)
                _IsComplete = value
            End Set
        End Property

        ''' <summary>
        ''' When False in ApplyLinq, rows for active and inactive team members are both kept.
        ''' </summary>
        Private _IsTeamMemberActive As Boolean
         
        Public Property IsTeamMemberActive() As Boolean
            Get
                Return _IsTeamMemberActive
            End Get
            Set(value As Boolean)
                _IsTeamMemberActive = value
            End Set
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Built anew on each read, with one parameter per property in declaration order. Nullable
        ''' values that are Nothing are handed to CreateParameter as they are, so how they reach the
        ''' database depends on that helper.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID), _
                CreateParameter("IsNotComplete", SqlDbType.Bit, ParameterDirection.Input, IsNotComplete), _
                CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID), _
                CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID), _
                CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID), _
                CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID), _
                CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID), _
                CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom), _
                CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo), _
                CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete), _
                CreateParameter("IsTeamMemberActive", SqlDbType.Bit, ParameterDirection.Input, IsTeamMemberActive)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a fresh list filled from SQLParameters, so it holds the same eleven entries, and
        ''' changing it does not affect the SQLParameters list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim output As New List(Of Microsoft.Data.SqlClient.SqlParameter)

                output.AddRange(Me.SQLParameters)

                Return output
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Leaves every nullable value Nothing and every flag False.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets all eleven values, in the same order in which SQLParameters lists them.
        ''' </summary>
        Public Sub New( _
             ByVal ClientID As Integer?, _
             ByVal IsNotComplete As Boolean, _
             ByVal LocationID As Integer?, _
             ByVal OfficeID As Integer?, _
             ByVal OfficeID_ServiceLineID As Integer?, _
             ByVal ProjectID As Integer?, _
             ByVal TeamMemberUID As Integer?, _
             ByVal DateFrom As DateTime?, _
             ByVal DateTo As DateTime?, _
             ByVal IsComplete As Boolean, _
             ByVal IsTeamMemberActive As Boolean _
        )

            Me.ClientID = ClientID
            Me.IsNotComplete = IsNotComplete
            Me.LocationID = LocationID
            Me.OfficeID = OfficeID
            Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
            Me.ProjectID = ProjectID
            Me.TeamMemberUID = TeamMemberUID
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.IsComplete = IsComplete
            Me.IsTeamMemberActive = IsTeamMemberActive

        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' Creates a narrowed copy in which the nine arguments replace this item's values, DateFrom
        ''' and DateTo stay as they are, and MasterData is cut down to the rows that meet every
        ''' active condition. For example, ProjectID 42 and IsComplete True, with every other
        ''' argument Nothing or False, keeps only rows where PROJECTID is 42 and ISCOMPLETE is true.
        ''' </summary>
        Public Function ApplyLinq( _
          ByVal ClientID As Integer?, _
          ByVal IsNotComplete As Boolean, _
          ByVal LocationID As Integer?, _
          ByVal OfficeID As Integer?, _
          ByVal OfficeID_ServiceLineID As Integer?, _
          ByVal ProjectID As Integer?, _
          ByVal TeamMemberUID As Integer?, _
          ByVal IsComplete As Boolean, _
          ByVal IsTeamMemberActive As Boolean _
        ) As CacheItem

            ' Starting from a full copy of this item's values lets the two dates, which are not
            ' arguments, carry over.
            Dim output As New CacheItem(Me.ClientID, Me.IsNotComplete, Me.LocationID, Me.OfficeID, Me.OfficeID_ServiceLineID, Me.ProjectID, Me.TeamMemberUID, Me.DateFrom, Me.DateTo, Me.IsComplete, Me.IsTeamMemberActive)

            ' // Apply linq parameters
            output.ClientID = ClientID
            output.IsNotComplete = IsNotComplete
            output.LocationID = LocationID
            output.OfficeID = OfficeID
            output.OfficeID_ServiceLineID = OfficeID_ServiceLineID
            output.ProjectID = ProjectID
            output.TeamMemberUID = TeamMemberUID
            output.IsComplete = IsComplete
            output.IsTeamMemberActive = IsTeamMemberActive

            ' // Ensure base properties are applied
            output.CacheItemID = Me.CacheItemID
            ' Copying the base properties lets the narrowed item expire and report like its
            ' source. Without this it would carry whatever a new CacheItem starts with.
            output.CacheExpiryMins = Me.CacheExpiryMins
            output.ExpiryDateTime = Me.ExpiryDateTime
            output.ProcName = Me.ProcName
            output.RootName = Me.RootName
            output.RootDisplayName = Me.RootDisplayName
            output.IsMaxRows = Me.IsMaxRows

            ' Each call to LinqParameters builds a new list. When the check passes, rows are
            ' filtered; otherwise the whole table is copied.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                  ' Each condition has the form "argument absent OrElse column matches". OrElse
                  ' stops before reading the column when the argument is Nothing or False, so a
                  ' column, and any cast failure in it, is only touched for active conditions.
                  Dim qResults As IEnumerable(Of DataRow)

                  Try
                        ' ToList runs this query here. Row reads, and any cast errors they raise,
                        ' happen inside this Try.
                        qResults = From row In Me.MasterData _
                        Where _
                            (ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = ClientID) AndAlso _
                            (Not IsNotComplete OrElse row.Field(Of Boolean)(Fields.ISNOTCOMPLETE)) AndAlso _
                            (LocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = LocationID) AndAlso _
                            (OfficeID Is Nothing OrElse row.Field(Of Integer?)(Fields.OFFICEID) = OfficeID) AndAlso _
                            (OfficeID_ServiceLineID Is Nothing OrElse row.Field(Of Integer?)(Fields.OFFICEID_SERVICELINEID) = OfficeID_ServiceLineID) AndAlso _
                            (ProjectID Is Nothing OrElse row.Field(Of Integer?)(Fields.PROJECTID) = ProjectID) AndAlso _
                            (TeamMemberUID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = TeamMemberUID) AndAlso _
                            (Not IsComplete OrElse row.Field(Of Boolean)(Fields.ISCOMPLETE)) AndAlso _
                            (Not IsTeamMemberActive OrElse row.Field(Of Boolean)(Fields.ISTEAMMEMBERACTIVE)) _
                        Select row
                        ' After this the query is a list, so the Count and CopyToDataTable calls
                        ' below do not run the filter a second time.
                        qResults = qResults.ToList()

                  Catch ex As Exception
                        ' The original error is kept as InnerException. Because the exception is
                        ' rethrown, qResults is never read unassigned below.
                        Throw New Exception("Linq filtering exception for ProjectEfficiency_ByProjectList", ex)
                  End Try

                  ' CopyToDataTable throws on an empty sequence, so the no-match case takes the
                  ' Clone branch instead.
                  If qResults IsNot Nothing AndAlso qResults.Count > 0 Then
                        ' CopyToDataTable builds a new table from the matching rows, so the source
                        ' MasterData keeps all its rows.
                        output.MasterData = qResults.CopyToDataTable
                  Else
                        ' Clone gives a table with the same columns and no rows, so callers still
                        ' see the expected schema.
                        output.MasterData = MasterData.Clone
                  End If
            Else
                  ' Copy keeps both the schema and the rows, so the result still owns a separate
                  ' table.
                  output.MasterData = MasterData.Copy
            End If


            Return output
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Column names for MasterData, each value equal to its field name. ApplyLinq reads nine of
    ''' them: the seven ID columns and the three flag columns other than the hours and name fields.
    ''' The rest name result columns this file does not filter on.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public COMPLETEDDATE As String = "COMPLETEDDATE"
        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
        Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
        Public JOBTITLENAME As String = "JOBTITLENAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public OFFICEID As String = "OFFICEID"
        Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
        Public OFFICEID_SERVICELINENAME As String = "OFFICEID_SERVICELINENAME"
        Public OFFICENAME As String = "OFFICENAME"
        Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
        Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
        Public PROJECTID As String = "PROJECTID"
        Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
        Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
        Public TOTALEFFICIENCYHOURS As String = "TOTALEFFICIENCYHOURS"
        Public TOTALTIMESHEETHOURS As String = "TOTALTIMESHEETHOURS"
        Public USERGROUPNAME As String = "USERGROUPNAME"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        Public TOTALPENDINGEFFICIENCYHOURS As String = "TOTALPENDINGEFFICIENCYHOURS"
        Public ISCOMPLETE As String = "ISCOMPLETE"
        Public ASSIGNEDTOWORKFLOWSTATUSNAME As String = "ASSIGNEDTOWORKFLOWSTATUSNAME"
        Public ISTEAMMEMBERACTIVE As String = "ISTEAMMEMBERACTIVE"
        Public TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS As String = "TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS"
        Public TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS"
        Public TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS"

    End Module

End Namespace
