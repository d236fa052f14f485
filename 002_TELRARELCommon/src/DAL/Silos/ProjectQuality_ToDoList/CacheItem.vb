' Carries the team-member filter for the to-do list query and turns it into stored-procedure
' parameters; the API matches cached entries on QualityTeamMemberUID and passes SQLParameters to
' the command.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_ToDoList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Constructors"

    Sub New()
        ' do nothing
    End Sub

    Sub New(ByVal QualityTeamMemberUID As Integer?)
        Me.QualityTeamMemberUID = QualityTeamMemberUID
    End Sub

#End Region

#Region "Properties"

    Public Property QualityTeamMemberUID As Integer?

#End Region

#Region "SQL Parameters"

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Builds a fresh list on each read holding one Int input parameter, named
            ' QualityTeamMemberUID through NameOf.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter(
                    NameOf(QualityTeamMemberUID),
                    SqlDbType.Int,
                    ParameterDirection.Input,
                    QualityTeamMemberUID
                    )
                }
        End Get
    End Property

#End Region

#Region "Linq Parameters For Caching"

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Holds the same parameters as SQLParameters, in a separate list.
            Dim _LinqParameters As New List(Of SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property

#End Region

End Class
End Namespace
