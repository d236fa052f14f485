Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.EngagementLetter_IsTermsEmailRequired
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' The procedure takes no parameters, so this list is always empty, and LinqParameters is empty
    ''' too. Each read builds a new list.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)

        Get
            'Create and populate for SQL call
            Dim Params As New List(Of SqlParameter)
            Return Params
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            'Create and populate for Linq call
            Dim Params As New List(Of SqlParameter)
            Params.AddRange(SQLParameters) 'Usually we will want to use the SQL parameters unless we are using a function call (like get date) to set the SQL value based on system time.
            Return Params
        End Get
    End Property

End Class
End Namespace
