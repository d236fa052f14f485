' Holds the two filter values for the team role summary cache and turns them into stored procedure
' parameters; the data, expiry and row-limit state come from the inherited Framework.CacheItem.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property HasNoParentProject As Boolean
        Public Property ReportDate As Date?

        ''' <summary>
        ''' Builds a new list of fresh SqlParameter objects on every read, so each caller gets
        ''' instances not yet attached to any command.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                    ParameterHelper.CreateParameter("ReportDate", SqlDbType.Date, ParameterDirection.Input, ReportDate)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that holds a newly built set of the same parameters as
        ''' SQLParameters.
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

        Public Sub New(ByVal HasNoParentProject As Boolean, ByVal ReportDate As Date?)
            Me.HasNoParentProject = HasNoParentProject
            Me.ReportDate = ReportDate
        End Sub

    End Class

End Namespace
