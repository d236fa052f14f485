' Carries one Permissions_Web result set keyed by DBUserID, and ApplyLinq returns a separate item
' whose table is filtered to the DBUserID the caller passes. That same property is also the stored
' procedure's single input parameter.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Permissions_Web
''' <summary>
''' Cache entry for Permissions_Web. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' When this is Nothing, every row passes the in-memory filter; the value also becomes the
    ''' procedure's DBUserID parameter.
    ''' </summary>
    Public Property DBUserID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)}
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

    Public Sub New(DBUserID As Integer?)
        Me.DBUserID = DBUserID
    End Sub

    ''' <summary>
    ''' For example, with cached DBUSERID values 2, 3 and 3, ApplyLinq(2) gives one row,
    ''' ApplyLinq(3) gives two, ApplyLinq(Nothing) gives all three, and ApplyLinq(8) gives an empty
    ''' clone.
    ''' </summary>
    Public Function ApplyLinq(DBUserID As Integer?) As CacheItem

        ' Starts from this item's DBUserID, which the next line replaces with the requested one.
        Dim result As New CacheItem(Me.DBUserID)
        result.DBUserID = DBUserID
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso (LinqParameters.Count > 0) Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = From row In MasterData
                      Where (If(result.DBUserID Is Nothing, True, row.Field(Of Integer?)(Fields.DBUSERID) = result.DBUserID))
                      Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Permissions_Web", ex)
            End Try

            If (Not rows Is Nothing) AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                ' Clone keeps the schema with zero rows, because CopyToDataTable cannot build a
                ' table from an empty sequence.
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class
End Namespace
