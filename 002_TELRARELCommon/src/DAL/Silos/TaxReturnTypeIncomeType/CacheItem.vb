' Cache entry for income type links, extending the framework item. DataContract with IsReference
' keeps object references when serialized. Both parameter lists are empty, so the procedure
' receives no arguments.
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeIncomeType
<DataContract(Namespace:="", IsReference:=True)>
Partial Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' A new empty list is built on every read, so callers never share it.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter)
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into another new list, which is likewise empty.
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
