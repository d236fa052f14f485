' Extends the framework cache item with the EngagementLetterID that keys a cached Get result, and
' builds the stored-procedure parameters from that ID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.EngagementLetter
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property EngagementLetterID As Integer?

    Public Sub New()
    End Sub
    Public Sub New(EngagementLetterID As Integer?)
        Me.EngagementLetterID = EngagementLetterID
    End Sub
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            ' A new list is built on each read, so separate callers never share one list instance.
            params.Add(ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID))
            Return params
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
End Class
End Namespace
