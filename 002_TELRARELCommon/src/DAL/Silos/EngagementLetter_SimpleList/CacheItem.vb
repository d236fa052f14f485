Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EngagementLetter_SimpleList
''' <summary>
''' Cache entry for EngagementLetter_SimpleList. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientID As Integer?

    ''' <summary>
    ''' A new list is built on every read. A SqlParameter can belong to only one command's parameter
    ''' collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim paramList As New List(Of SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientID As Integer?)
        Me.ClientID = ClientID
    End Sub

    ''' <summary>
    ''' Copies this item's metadata but takes the caller's filter values and builds a separate
    ''' table.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?) As CacheItem

        Dim result As New CacheItem(Me.ClientID)
        result.ClientID = ClientID
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        ' The procedure returns every client's letters; the caller gets its own table of the
        ' requested client's letters (every letter when no client is given).
        Dim rows = From row In MasterData
                   Where ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = ClientID
                   Select row
        result.MasterData = If(rows.Any, rows.CopyToDataTable, MasterData.Clone)

        Return result

    End Function

End Class
End Namespace
