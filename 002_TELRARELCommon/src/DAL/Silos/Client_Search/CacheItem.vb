' Holds one cached result of the Client_Search procedure and produces per-request filtered copies
' of it. ClientID and DBSearchText go to the procedure through SQLParameters. ApplyLinq then
' narrows the cached rows by ClientID, IsActive and the caller's row security. It returns them in
' a new item that carries the request's values, not the values the cached item was loaded with.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Client_Search
''' <summary>
''' Cache entry for Client_Search. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DBSearchText As String
    Public Property ClientID As Integer?
    ''' <summary>
    ''' Not sent to the procedure; only the in-memory filter in ApplyLinq reads it.
    ''' </summary>
    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Creates new SqlParameter objects on every read, so the set can be added to a command
            ' without being tied to an earlier parameter collection.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID), ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText)}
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

    Public Sub New(DBSearchText As String, ClientID As Integer?, IsActive As Boolean)
        Me.DBSearchText = DBSearchText
        Me.ClientID = ClientID
        Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(DBSearchText As String, ClientID As Integer?, IsActive As Boolean, WebUID As Integer?) As CacheItem

        ' The constructor's values are overwritten just below by the arguments, so the result
        ' reports what this request asked for.
        Dim result As New CacheItem(Me.DBSearchText, Me.ClientID, Me.IsActive)
        result.DBSearchText = DBSearchText
        result.ClientID = ClientID
        result.IsActive = IsActive
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        ' With WebUID, a row is kept only if its CLIENTID is null or is in that user's RowSecurity
        ' client list.
        Dim clientIDList As New List(Of Integer?)
        If WebUID.HasValue Then clientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        ' LinqParameters always holds two entries, so the filter below always runs.
        If LinqParameters IsNot Nothing AndAlso (LinqParameters.Count > 0 OrElse WebUID.HasValue) Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A ClientID of Nothing skips the client test. IsActive False keeps active and
                ' inactive rows alike, while True keeps only rows whose ISACTIVE is True.
                ' DBSearchText is not tested here. Example: ClientID 4 with IsActive True keeps
                ' rows with CLIENTID 4 and ISACTIVE True that also pass the WebUID check.
                rows = From row In MasterData
                      Where (If(result.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID)) AndAlso (If(result.IsActive, row.Field(Of Boolean?)(Fields.ISACTIVE) = True, True)) AndAlso (If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                      Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Client_Search", ex)
            End Try

            ' The query is deferred and runs at Count and again at CopyToDataTable. No matching
            ' rows gives Clone, a zero-row table with the same columns, since CopyToDataTable
            ' throws on an empty source.
            If (Not rows Is Nothing) AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class
End Namespace
