' Holds the three filter values for the pipeline performance cache, turns them into stored
' procedure parameters and derives per-request views of a cached entry. ApplyLinq copies the
' entry's identity, expiry and truncation flag into a new item and gives it its own table,
' filtered by status ID, so filtering never alters the cached MasterData.
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.Project_PipelinePerformanceList

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property HasNoParentProject As Boolean
        Public Property ReportDate As Date?
        Public Property InHouseKPIStatusID As Integer?

        ''' <summary>
        ''' Builds a new list of fresh SqlParameter objects on every read, so no returned instance
        ''' is already attached to a command.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                    ParameterHelper.CreateParameter("ReportDate", SqlDbType.Date, ParameterDirection.Input, ReportDate),
                    ParameterHelper.CreateParameter("InHouseKPIStatusID", SqlDbType.Int, ParameterDirection.Input, InHouseKPIStatusID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that holds a newly built set of the same three parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Parameters As New List(Of SqlParameter)
                Parameters.AddRange(SQLParameters)
                Return Parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal HasNoParentProject As Boolean, ByVal ReportDate As Date?, ByVal InHouseKPIStatusID As Integer?)
            Me.HasNoParentProject = HasNoParentProject
            Me.ReportDate = ReportDate
            Me.InHouseKPIStatusID = InHouseKPIStatusID
        End Sub

        ''' <summary>
        ''' Example: a cached entry whose rows have status IDs 1, 2 and 2 yields a new item with the
        ''' two rows of status 2 when asked for 2, and with all three rows when asked for Nothing.
        ''' </summary>
        Public Function ApplyLinq(ByVal InHouseKPIStatusID As Integer?) As CacheItem

            ' Built with the entry's own status ID and then given the requested one, so the new
            ' item reports the filter that was applied rather than the one it was fetched with.
            Dim linqDal As New CacheItem(HasNoParentProject, ReportDate, Me.InHouseKPIStatusID)
            linqDal.InHouseKPIStatusID = InHouseKPIStatusID

            linqDal.CacheItemID = CacheItemID
            linqDal.CacheExpiryMins = CacheExpiryMins
            linqDal.ExpiryDateTime = ExpiryDateTime
            linqDal.ProcName = ProcName
            linqDal.RootName = RootName
            linqDal.RootDisplayName = RootDisplayName
            linqDal.IsMaxRows = IsMaxRows

            ' Filtering below uses the status ID set on linqDal, not the cached entry's own value.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim res As IEnumerable(Of System.Data.DataRow)
                Try
                    ' A requested status ID of Nothing keeps every row; otherwise a row is kept
                    ' when its status column equals the requested value.
                    res = From row In MasterData.AsEnumerable Where (linqDal.InHouseKPIStatusID Is Nothing OrElse (linqDal.InHouseKPIStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.INHOUSEKPISTATUSID) = linqDal.InHouseKPIStatusID)) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Project_PipelinePerformanceList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone
                ' supplies an empty table with the same columns instead.
                If Not (res Is Nothing) AndAlso res.Count > 0 Then
                    linqDal.MasterData = res.CopyToDataTable
                Else
                    linqDal.MasterData = MasterData.Clone
                End If

            Else
                ' Copy duplicates both schema and rows, so the new item still does not share the
                ' cached table.
                linqDal.MasterData = MasterData.Copy
            End If


            Return linqDal

        End Function

    End Class

End Namespace
