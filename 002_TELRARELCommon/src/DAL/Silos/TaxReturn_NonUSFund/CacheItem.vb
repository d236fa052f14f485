' Holds one cached result set for the TaxReturn_NonUSFund procedure, keyed by an optional
' TaxReturnID, which is its only query parameter. ApplyLinq makes a per-user copy. It carries over
' the cache metadata and keeps only the MasterData rows whose CLIENTID the web user may see under
' row security, leaving the cached table unchanged.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxReturn_NonUSFund
Public Class CacheItem : Inherits Framework.CacheItem
  Public Property TaxReturnID As Integer?
  ''' <summary>
  ''' Builds a new list on each read, so each command can receive its own parameter collection. The
  ''' value comes straight from TaxReturnID, which may be Nothing.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim mLinqParameters As New List(Of SqlClient.SqlParameter)
      mLinqParameters.AddRange(SQLParameters)
      Return mLinqParameters
    End Get
  End Property
  Public Sub New()
  End Sub
  Public Sub New(ByVal TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub
  Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
    Dim mNewCache As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}
    Dim mClientIDList As New List(Of Integer?)
    If WebUID IsNot Nothing Then
      mClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
    End If
    If WebUID IsNot Nothing Then
      Dim mNewFilteredRows As IEnumerable(Of DataRow)
      Try
        ' A row is kept when its CLIENTID is Nothing or is in the user's permitted list. For
        ' example, the list {3, 7} keeps rows with CLIENTID 3, 7 or Nothing and drops a row with
        ' 5.
        mNewFilteredRows = MasterData.AsEnumerable.Where(Function(row) (WebUID Is Nothing) OrElse (row.Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSFund.Fields.CLIENTID) Is Nothing) OrElse (mClientIDList.Contains(row.Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSFund.Fields.CLIENTID)))).Select(Function(row) row)
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxReturn_NonUSFund", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so when no row matches, an empty Clone with
      ' the same schema is used instead.
      If mNewFilteredRows IsNot Nothing AndAlso mNewFilteredRows.Count > 0 Then
        mNewCache.MasterData = mNewFilteredRows.CopyToDataTable
      Else
        mNewCache.MasterData = MasterData.Clone
      End If
    Else
      ' Without a WebUID, every row is copied unfiltered.
      mNewCache.MasterData = MasterData.Copy
    End If
    Return mNewCache
  End Function
End Class
End Namespace
