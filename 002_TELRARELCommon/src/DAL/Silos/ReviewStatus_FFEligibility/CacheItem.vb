Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ReviewStatus_FFEligibility
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "PARAMETER ARRAYS"
    ''' <summary>
    ''' SQL Query Collections for API accessor
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Always empty: the proc takes no parameters, and LinqParameters copies this empty
            ' list.
            Return New List(Of SqlParameter)
        End Get
    End Property

    ''' <summary>
    ''' SQL Query Collections for Linq Results
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)

            Return result
        End Get

    End Property


#End Region


End Class
End Namespace
