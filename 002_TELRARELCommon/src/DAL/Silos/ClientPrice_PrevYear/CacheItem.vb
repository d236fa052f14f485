' Holds the three optional filter IDs of one ClientPrice_PrevYear query, on top of the data kept
' by Framework.CacheItem. API.Get compares these IDs with its arguments to find a cached entry,
' and reads SQLParameters to build the stored procedure call.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Namespace DAL.Silos.ClientPrice_PrevYear
''' <summary>
''' Cache Item for a datatable in memory
''' </summary>
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property ProjectComplexityID As Nullable(Of Integer)
    Public Property ProjectTypeID As Nullable(Of Integer)
    Public Property EngagementLetterID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds a fresh list on each read, so each command gets its own SqlParameter objects; the
    ''' names must match the procedure's parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID),
                ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID),
                ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID)
            }
        End Get
    End Property

    ''' <summary>
    ''' List of parameters used to populate the Cache List
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Copies the same three parameters into a new list that callers can extend without
            ' changing SQLParameters.
            Dim pList As New List(Of SqlParameter)
            pList.AddRange(Me.SQLParameters)
            Return pList
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets the filters that API.Get matches on and sends as parameters.
    ''' </summary>
    Public Sub New(ProjectComplexityID As Nullable(Of Integer), ProjectTypeID As Nullable(Of Integer), EngagementLetterID As Nullable(Of Integer))
        Me.ProjectComplexityID = ProjectComplexityID
        Me.ProjectTypeID = ProjectTypeID
        Me.EngagementLetterID = EngagementLetterID
    End Sub

End Class
End Namespace
