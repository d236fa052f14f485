' Holds the QualityRating result set. Its stored procedure takes no inputs, so both parameter
' lists are empty and the item carries only inherited framework state. CacheExpiry declares no
' members.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.QualityRating

    ''' <summary>
    ''' CacheExpiry
    ''' </summary>
    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' CacheItem
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <inheritdoc cref="Framework.CacheItem.SQLParameters" />
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new empty list on each read, so the API runs the procedure without parameters.
                Return New List(Of SqlParameter)
            End Get
        End Property

        ''' <inheritdoc cref="Framework.CacheItem.LinqParameters" />
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim ListOfSqlParameters As New List(Of SqlParameter)
                ListOfSqlParameters.AddRange(SQLParameters)
                Return ListOfSqlParameters
            End Get
        End Property

        ''' <inheritdoc />
        Public Sub New()
        End Sub

    End Class

End Namespace
