' Holds the ScheduleK1AvailabilityType cache item. The item carries the AvailabilityTypeID filter,
' builds the stored-procedure parameter from it, and can filter data that is already loaded in
' memory. ApplyLinq makes a new item that keeps the cache metadata of the current one and holds
' only the rows chosen by AvailabilityTypeID. The Fields module supplies the column names that the
' filter reads.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Interfaces
Imports SqlClient = Microsoft.Data.SqlClient
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.ScheduleK1AvailabilityType
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing means no filter: it is sent as the procedure input as Nothing, and in ApplyLinq
        ''' it keeps every row.
        ''' </summary>
        Public Property AvailabilityTypeID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("AvailabilityTypeID", SqlDbType.Int, ParameterDirection.Input, AvailabilityTypeID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list filled from SQLParameters; because that list holds one parameter, its
        ''' Count is 1.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim response As New List(Of SqlClient.SqlParameter)
                response.AddRange(SQLParameters)
                Return response
            End Get
        End Property

        ''' <summary>
        '''     Parameterless constructor
        ''' </summary>
        Public Sub New()
            MyBase.new()
        End Sub

        ''' <summary>
        '''     Constructor - initialises primitives
        ''' </summary>
        Public Sub New(AvailabilityTypeID As Integer?)
            MyBase.New()
            Me.AvailabilityTypeID = AvailabilityTypeID
        End Sub

        ''' <summary>
        '''     Apply Linq filter
        ''' </summary>
        Public Function ApplyLinq(AvailabilityTypeID As Integer?) As CacheItem
            ' The new item starts from this item's ID and then takes the requested one. It also
            ' copies the cache metadata, so it reports the same CacheItemID, expiry, procedure and
            ' IsMaxRows flag as its source.
            Dim filtered As New CacheItem(Me.AvailabilityTypeID)
            filtered.AvailabilityTypeID = AvailabilityTypeID

            filtered.CacheItemID = CacheItemID
            filtered.CacheExpiryMins = CacheExpiryMins
            filtered.ExpiryDateTime = ExpiryDateTime
            filtered.ProcName = ProcName
            filtered.RootName = RootName
            filtered.RootDisplayName = RootDisplayName
            filtered.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredTable As IEnumerable(Of DataRow)

                Try
                    ' With AvailabilityTypeID = 2, only rows whose AVAILABILITYTYPEID column
                    ' equals 2 remain; with Nothing, every row passes the filter.
                    filteredTable = From row In MasterData
                                    Where Not filtered.AvailabilityTypeID.HasValue OrElse (filtered.AvailabilityTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.AVAILABILITYTYPEID) = filtered.AvailabilityTypeID)
                                    Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ScheduleK1AvailabilityType", ex)
                End Try

                ' CopyToDataTable needs at least one row, so when nothing matches the code falls
                ' back to Clone, which keeps the columns but no rows.
                If filteredTable IsNot Nothing AndAlso filteredTable.Count > 0 Then
                    filtered.MasterData = filteredTable.CopyToDataTable
                Else
                    filtered.MasterData = MasterData.Clone()
                End If
            Else
                filtered.MasterData = MasterData.Copy()
            End If

            Return filtered
        End Function

    End Class

    Public Module Fields
        Public AVAILABILITYTYPEID As String = "AVAILABILITYTYPEID"
        Public AVAILABILITYTYPENAME As String = "AVAILABILITYTYPENAME"
    End Module
End Namespace
