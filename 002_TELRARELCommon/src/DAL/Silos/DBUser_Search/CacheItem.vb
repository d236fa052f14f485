' Holds one DBUser_Search query's filter values, turns them into stored procedure parameters, and
' carries the data and cache fields it inherits. The API's Get builds one from the caller's
' arguments and sends SQLParameters to the procedure. Get then calls ApplyLinq on the chosen
' cached item to hand back a separate, filtered copy. ApplyLinq narrows rows only by DBUserID and
' IsActive, so the other three filters depend on the cached item having been fetched with matching
' values.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.DBUser_Search
Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property DBUserID As Integer?
    Public Property ProjectID As Integer?
    Public Property TeamRoleID As Integer?
    Public Property DBSearchText As String
    Public Property IsActive As Boolean

    ''' <summary>
    ''' Builds a new list of five input parameters on each read. Get reads it once for Parameters
    ''' and again for the command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID),
                DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID),
                DAL.Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)}
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into another list. Its five entries make ApplyLinq always take the
    ''' filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqList As New List(Of SqlParameter)
            linqList.AddRange(SQLParameters)
            Return linqList

        End Get
    End Property

    Public Sub New()
        'Does not need any implementation
    End Sub

    Public Sub New(ByVal DBUserID As Integer?, ByVal ProjectID As Integer?, ByVal TeamRoleID As Integer?, ByVal DBSearchText As String, ByVal IsActive As Boolean)
        Me.DBUserID = DBUserID
        Me.ProjectID = ProjectID
        Me.TeamRoleID = TeamRoleID
        Me.DBSearchText = DBSearchText
        Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' Returns a new item with this item's cache identity, expiry and max-rows flag, but with the
    ''' caller's DBUserID and IsActive and a narrowed copy of MasterData. The cached item itself
    ''' stays unchanged.
    ''' </summary>
    Public Function ApplyLinq(ByVal DBUserID As Integer?, ByVal IsActive As Boolean) As CacheItem
        ' ProjectID, TeamRoleID and DBSearchText come from the cached item, not the caller.
        Dim item As New CacheItem(Me.DBUserID, Me.ProjectID, Me.TeamRoleID, Me.DBSearchText, Me.IsActive)
        item.DBUserID = DBUserID
        item.IsActive = IsActive
        item.CacheItemID = Me.CacheItemID
        item.CacheExpiryMins = Me.CacheExpiryMins
        item.ExpiryDateTime = Me.ExpiryDateTime
        item.ProcName = Me.ProcName
        item.RootName = Me.RootName
        item.RootDisplayName = Me.RootDisplayName
        item.IsMaxRows = Me.IsMaxRows
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            'Linq assumes that all the cached searches are hits
            'We then remove rows for all non-matching filters before returning the filtered datatable
            Dim linqFilteredData As System.Collections.Generic.IEnumerable(Of DataRow)
            Try
                linqFilteredData = Me.MasterData.AsEnumerable().Where(
                    Function(row)
                        ' Keeps a row when DBUserID is Nothing or equals DBUSERID. When IsActive
                        ' is True, ISACTIVE must also be True. For example, DBUserID 7 with
                        ' IsActive False keeps every row for user 7, active or not.
                        Return If(item.DBUserID IsNot Nothing, If(item.DBUserID Is Nothing, False, row.Field(Of Integer?)(Fields.DBUSERID) = item.DBUserID), True) _
                                AndAlso If(item.IsActive, If(item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE), True, False), True)

                    End Function).Select(Function(row) row)
                ' ToList runs the query here, so column or cast errors surface inside the Try.
                linqFilteredData = linqFilteredData.ToList()

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for DBUser_Search", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches instead yields Clone, an
            ' empty table with the same columns.
            If linqFilteredData IsNot Nothing AndAlso linqFilteredData.Count > 0 Then
                item.MasterData = linqFilteredData.CopyToDataTable
            Else
                item.MasterData = Me.MasterData.Clone()
            End If

        Else
            item.MasterData = Me.MasterData.Copy
        End If

        Return item
    End Function
End Class
End Namespace
