' Cache entry for the caption list, extending the framework cache item. Its parameter properties
' return empty lists, so the procedure is always called without arguments.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeCaption_List
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' A new list is built on every read, so changes a caller makes to it never reach the item.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter)
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into another new list, which is empty here as well.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim pList As New List(Of SqlParameter)
            pList.AddRange(SQLParameters)
            Return pList
        End Get
    End Property

End Class


End Namespace
