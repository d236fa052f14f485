Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ServiceLineRole

    ''' <summary>
    ''' Cached result of the ServiceLineRole proc; ServiceLineID and TeamRoleID are both proc
    ''' parameters and filter keys.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Public properties"
        'Declare any properties that are specific to this cacheItem (these will all be created by a call to the specific SP)
        Public Property ServiceLineID As Integer? 'The ? denotes that it is a nullable property
        Public Property TeamRoleID As Integer?
#End Region

#Region "SQL Specific"
        ''' <summary>
        ''' Builds new SqlParameter objects on each read, so each command gets its own; a
        ''' SqlParameter can belong to only one collection at a time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                'Parameters
                Dim prmArray As New List(Of SqlParameter)
                prmArray.Add(Helpers.ParameterHelper.CreateParameter("ServiceLineID", SqlDbType.Int, ParameterDirection.Input, ServiceLineID)) 'Size Length Precision Scale
                prmArray.Add(Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID)) 'Size Length Precision Scale


                'Return
                Return prmArray
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                'All parameters
                Dim prmArray As New List(Of SqlParameter)
                prmArray.AddRange(SQLParameters)

                'Return
                Return prmArray
            End Get
        End Property
#End Region

#Region "Create/Destroy"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Create a specific cacheItem
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ServiceLineID As Integer?, TeamRoleID As Integer?)
            MyBase.New()

            'Declare any variables that need to be populated (as above) (these should all be passed as parameters into this thread)
            Me.ServiceLineID = ServiceLineID
            Me.TeamRoleID = TeamRoleID

        End Sub
#End Region

#Region "Apply Linq filtering"
        Public Function ApplyLinq(ServiceLineID As Integer?, TeamRoleID As Integer?) As ServiceLineRole.CacheItem

            Dim result As New ServiceLineRole.CacheItem(Me.ServiceLineID, Me.TeamRoleID)

            'Filter the parameters
            result.ServiceLineID = ServiceLineID
            result.TeamRoleID = TeamRoleID

            'Carry the values of referencing properties into the result
            result.CacheItemID = Me.CacheItemID 'Needed for the log
            result.CacheExpiryMins = Me.CacheExpiryMins
            result.ExpiryDateTime = Me.ExpiryDateTime
            result.ProcName = Me.ProcName
            result.RootName = Me.RootName
            result.RootDisplayName = Me.RootDisplayName
            result.IsMaxRows = Me.IsMaxRows

            'Filter the data
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filterResult As IEnumerable(Of DataRow)
                Try
                    filterResult = From row In Me.MasterData
                            Where (result.ServiceLineID Is Nothing OrElse (result.ServiceLineID IsNot Nothing AndAlso row.Field(Of Integer?)(ServiceLineRole.Fields.SERVICELINEID) = result.ServiceLineID)) _
                            AndAlso (result.TeamRoleID Is Nothing OrElse (result.TeamRoleID IsNot Nothing AndAlso row.Field(Of Integer?)(ServiceLineRole.Fields.TEAMROLEID) = result.TeamRoleID))
                            Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ServiceLineRole", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no match yields Clone: same
                ' columns, zero rows.
                If Not filterResult Is Nothing AndAlso filterResult.Count > 0 Then
                    result.MasterData = filterResult.CopyToDataTable
                Else
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so callers cannot alter the cached table.
                result.MasterData = Me.MasterData.Copy
            End If

            Return result 'NB - DO NOT REFINE THE DATA HERE - REFINE IT AS IT IS REQUESTED

        End Function
#End Region

    End Class

End Namespace
