Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBUser_WebEmailVerify
''' <summary>
''' Cache entry for DBUser_WebEmailVerify. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property UserID As Integer?

    ''' <summary>
    ''' A new list is built on every read. A SqlParameter can belong to only one command's parameter
    ''' collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, UserID)}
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

    Public Sub New(UserID As Integer?)
        Me.UserID = UserID
    End Sub

    ''' <summary>
    ''' Copies this item's metadata but takes the caller's filter values and builds a separate
    ''' table.
    ''' </summary>
    Public Function ApplyLinq(UserID As Integer?) As CacheItem

        Dim result As New CacheItem(Me.UserID)
        result.UserID = UserID
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        ' The procedure has already filtered the rows; the caller gets its own copy.
        result.MasterData = MasterData.Copy

        Return result

    End Function

End Class
End Namespace
