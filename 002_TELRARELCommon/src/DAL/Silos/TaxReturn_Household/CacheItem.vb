' Holds one cached read of tax return household rows keyed by TaxReturnID, supplies the
' stored-procedure parameter for that key, and builds per-user copies of the cached table.
' ApplyLinq leaves MasterData untouched and returns a new item. That item copies the metadata and
' keeps only the rows whose client the user may see.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxReturn_Household
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Builds a fresh list on every read, so each caller gets its own list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim paramList As New List(Of SqlParameter)
        paramList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return paramList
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
      MyBase.New
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      MyBase.New

      Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      Dim copyCacheItem As New CacheItem(TaxReturnID)
      copyCacheItem.CacheItemID = CacheItemID
      copyCacheItem.CacheExpiryMins = CacheExpiryMins
      copyCacheItem.ExpiryDateTime = ExpiryDateTime
      copyCacheItem.ProcName = ProcName
      copyCacheItem.RootName = RootName
      copyCacheItem.RootDisplayName = RootDisplayName
      copyCacheItem.IsMaxRows = IsMaxRows

      Dim ClientIDVisibleList As New List(Of Integer?)

      If WebUID.HasValue Then
        ' Client ids the user may see, taken as distinct values from the row-security result.
        ClientIDVisibleList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      If WebUID.HasValue Then
        Dim LinqedRows As IEnumerable(Of DataRow)
        Try
          ' Rows with no CLIENTID are kept for every user. Rows with a CLIENTID are kept only if
          ' it is in the visible list.
          LinqedRows = From row In MasterData
                       Where (If(WebUID.HasValue, (If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, ClientIDVisibleList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)), True))
                       Select row

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_Household", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows are visible the item gets
        ' Clone instead: an empty table with the same columns.
        If Not LinqedRows Is Nothing AndAlso LinqedRows.Count > 0 Then
          copyCacheItem.MasterData = LinqedRows.CopyToDataTable
        Else
          copyCacheItem.MasterData = MasterData.Clone
        End If
      Else
        ' Without a WebUID, all rows are returned as a full Copy, so callers never hold the cached
        ' table itself.
        copyCacheItem.MasterData = MasterData.Copy
      End If

      Return copyCacheItem
    End Function

  End Class

End Namespace
