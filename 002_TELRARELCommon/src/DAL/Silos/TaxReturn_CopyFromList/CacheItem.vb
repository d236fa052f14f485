' Extends the framework cache item with the ClientID filter, exposing it as stored procedure
' parameters. It also produces per-user copies of the cached rows. ApplyLinq copies the item's
' metadata to a new item and fills it with either every row or only the rows the WebUID may see
' under row security.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CopyFromList
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region "Properties"
    Public Property ClientID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds new parameter objects on each read, so every caller gets its own list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim list As New List(Of SqlParameter)
        list.AddRange(SQLParameters)
        Return list
      End Get
    End Property
#End Region

#Region "New"
    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ClientID As Nullable(Of Integer))
      MyBase.New()
      Me.ClientID = ClientID
    End Sub
#End Region

#Region "ApplyLinq"
    Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem

      Dim newCacheItem As New CacheItem(ClientID) With {
        .CacheItemID = CacheItemID,
        .CacheExpiryMins = CacheExpiryMins,
        .ExpiryDateTime = ExpiryDateTime,
        .ProcName = ProcName,
        .RootName = RootName,
        .RootDisplayName = RootDisplayName,
        .IsMaxRows = IsMaxRows
      }
      Dim distinctValues As New List(Of Integer?)
      If WebUID IsNot Nothing Then
        ' The client IDs this WebUID may access, taken from the CLIENTID column of the
        ' row-security lookup.
        distinctValues = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If
      'Authorisation filter
      If WebUID IsNot Nothing Then
        Dim filteredRows As IEnumerable(Of DataRow)
        Try
          ' Rows with a null CLIENTID always pass, and other rows pass only if their client is in
          ' distinctValues.
          filteredRows = From row In MasterData
                         Where If(WebUID IsNot Nothing, If(row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_CopyFromList.Fields.CLIENTID) Is Nothing, True, distinctValues.Contains(row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_CopyFromList.Fields.CLIENTID))), True)
                         Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_CopyFromList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone supplies an
        ' empty table with the same columns.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          newCacheItem.MasterData = filteredRows.CopyToDataTable
        Else
          newCacheItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy duplicates the rows, so edits made by the caller never reach the cached table.
        newCacheItem.MasterData = MasterData.Copy
      End If

      Return newCacheItem

    End Function
#End Region

  End Class
End Namespace
