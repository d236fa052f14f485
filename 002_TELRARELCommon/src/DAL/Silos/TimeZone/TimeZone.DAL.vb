' Defines the cache item for the time-zone silo, which sends no stored-procedure parameters, and a
' module that holds the column names TIMEZONEID and TIMEZONENAME as public string fields.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TimeZone

    Public Class CacheItem : Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                Return params
            End Get
        End Property

        ' start user/custom fields

        ' end user/custom fields

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                ' This type adds no filter parameters of its own, so the list only mirrors
                ' SQLParameters, which is always empty here.
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

    End Class

    Public Module Fields
        ' start sql fields
        Public TIMEZONEID As String = "TIMEZONEID"
        Public TIMEZONENAME As String = "TIMEZONENAME"
        ' end sql fields
    End Module

End Namespace
