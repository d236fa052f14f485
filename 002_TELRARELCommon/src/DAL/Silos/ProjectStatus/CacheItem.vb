' Holds a project status cache entry, adding only parameter lists to Framework.CacheItem because
' the query takes no input.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectStatus
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Constructors"

    Sub New()
        ' do nothing
    End Sub

#End Region

#Region "SQL Parameters"

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new empty list on each read, so the command gets no parameters.
            Return New List(Of SqlParameter)
        End Get
    End Property

#End Region

#Region "Linq Parameters For Caching"

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property

#End Region

End Class
End Namespace
