' Holds one cached result set for a tax return's dependent-expense list and produces per-user
' views of it. TaxReturnID feeds the single query parameter, while ApplyLinq copies this item's
' cache metadata into a new item and fills that item's MasterData with a filtered copy, so the
' cached table itself is not altered here.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxDependentExpense_SimpleList

Public Class CacheItem

  Inherits Framework.CacheItem

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Rebuilt on each read as a new one-item list carrying TaxReturnID, which may be Nothing.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub
  Public Function ApplyLinq(WebUID As Integer?) As CacheItem

    Dim filter As Integer? = WebUID

    ' create an 'empty' cache item
    Dim c As New CacheItem(TaxReturnID) With {
      .CacheItemID = Me.CacheItemID,
      .CacheExpiryMins = Me.CacheExpiryMins,
      .ExpiryDateTime = Me.ExpiryDateTime,
      .ProcName = Me.ProcName,
      .RootName = Me.RootName,
      .RootDisplayName = Me.RootDisplayName,
      .IsMaxRows = Me.IsMaxRows
    }

    Dim clientIDs As New List(Of Integer?)
    If filter IsNot Nothing Then clientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, filter, False, True).Data, RowSecurity.Fields.CLIENTID)

    ' conditionally add Linq here for parameters
    If filter IsNot Nothing Then

      Dim rows As IEnumerable(Of DataRow)
      Try
        ' Keeps rows whose CLIENTID is null or among the user's permitted clients; with permitted
        ' IDs {10, 12}, rows with 10 and null stay while 11 is dropped.
        rows = From row In Me.MasterData
               Where ((filter Is Nothing) OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
               Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxDependentExpense_SimpleList", ex)
      End Try

      ' CopyToDataTable cannot build a table from zero rows, so an empty result falls back to
      ' Clone, which keeps the columns but no rows.
      If rows IsNot Nothing AndAlso rows.Count > 0 Then
        c.MasterData = rows.CopyToDataTable
      Else
        c.MasterData = MasterData.Clone
      End If

    Else

      ' No LINQ filtering required for this object
      c.MasterData = MasterData.Copy

    End If


    Return c

  End Function


End Class
End Namespace
