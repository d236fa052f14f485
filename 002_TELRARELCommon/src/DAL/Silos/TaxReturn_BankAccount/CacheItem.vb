Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_BankAccount
  ''' <summary>
  ''' Cache entry for one TaxReturnID query. The cached MasterData is shared by all callers, so
  ''' ApplyLinq hands out a per-user copy and leaves the cached table untouched.
  ''' </summary>
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds new SqlParameter instances on every call. A SqlParameter can belong to only one
        ' command's collection, so each caller gets its own set.
        Return New List(Of SqlClient.SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Always returns a new CacheItem with its own table, so callers cannot change the cached rows.
    ''' Rows whose CLIENTID is null are kept for every user.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      'Create a new instance, with no master data (to avoid duplicating the table when we add filtered rows)
      Dim filteredCacheItem As New CacheItem(Me.TaxReturnID) With {
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
      }

      'Take lists from other tables to avoid repeated table calls in the loops...
      Dim CLIENTIDs As New List(Of Integer?)
      'Security...
      If WebUID IsNot Nothing Then
        ' Client IDs the web user may see, read once here so the row filter below does not query
        ' row security for each row.
        CLIENTIDs = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If

      If WebUID IsNot Nothing Then

        'Run through each row...
        Dim _sourceRows As IEnumerable(Of DataRow)

        Try
          _sourceRows = (From row In MasterData
                         Where (WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse CLIENTIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                         Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_BankAccount", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result must fall back to Clone,
        ' which keeps the schema with no rows.
        If _sourceRows IsNot Nothing AndAlso _sourceRows.Count > 0 Then
          'Relevant rows were found, add them to the filtered cache...
          filteredCacheItem.MasterData = _sourceRows.CopyToDataTable
        Else
          'No rows found, add an empty table with the correct schema...
          filteredCacheItem.MasterData = MasterData.Clone
        End If

      Else

        ' No WebUID means no row filtering, but the caller still gets a copy rather than the
        ' cached table.
        filteredCacheItem.MasterData = MasterData.Copy

      End If

      'Pass the filtered version into the client code...
      Return filteredCacheItem

    End Function


  End Class
End Namespace
