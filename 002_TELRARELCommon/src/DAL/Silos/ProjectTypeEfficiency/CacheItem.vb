Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectTypeEfficiency
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ProjectTypeID As Int32?

        ''' <summary>
        ''' Builds new SqlParameter objects on each read, so a list handed to a command is never
        ''' already attached elsewhere.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding a fresh copy of the same parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim toReturn As New List(Of SqlClient.SqlParameter)
                toReturn.AddRange(SQLParameters)
                Return toReturn
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ProjectTypeID As Int32?)
            Me.ProjectTypeID = ProjectTypeID
        End Sub

    End Class
End Namespace
