' Represents one cached TaxReturn_DependentExpense query, keyed by TaxReturnID, and extends the
' framework CacheItem. ApplyLinq returns a separate copy with the same metadata. When a WebUID is
' given, that copy's rows are filtered by the user's row-security client list; otherwise it is a
' straight copy of MasterData. Rows are never modified in the cached item itself.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_DependentExpense
''' <summary>
''' Holds a specific executed TaxReturn_DependentExpense query structure
''' A list of cacheitems will persist as a cache of recently executed queries
''' </summary>

Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' A new list is built on each read, so callers adding it to a command do not share SqlParameter
  ''' instances between commands.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim Results As New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
      Return Results
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim Results As New List(Of SqlParameter)
      Results.AddRange(SQLParameters)
      Return Results
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub


  ''' <summary>
  ''' Copies the metadata, then fills MasterData without changing the cached table.
  ''' </summary>
  Public Function ApplyLinq(WebUID As Integer?) As CacheItem

    Dim Result As New CacheItem(TaxReturnID) With {
      .CacheItemID = CacheItemID,
      .CacheExpiryMins = CacheExpiryMins,
      .ExpiryDateTime = ExpiryDateTime,
      .ProcName = ProcName,
      .RootName = RootName,
      .RootDisplayName = RootDisplayName,
      .IsMaxRows = IsMaxRows
    }

    Dim RowSecurityClientIDs As List(Of Integer?) = New List(Of Integer?)

    ' The allowed client IDs are fetched once per call and reused for every row in the filter
    ' below.
    If WebUID.HasValue Then
      'get the row security client list for the current user
      RowSecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    If WebUID.HasValue Then

      Dim Rows As IEnumerable(Of DataRow)

#Disable Warning BC42016
      Try

#Enable Warning BC42016
        ' A row is kept when its CLIENTID is null or in the allowed list. For example, with
        ' allowed IDs {3, 7}, rows with CLIENTID 3 and with no CLIENTID are kept, and a row with
        ' CLIENTID 5 is dropped. The query is lazy, so a failure in the filter can surface at
        ' Count below, outside this Try.
        Rows = From row In MasterData
               Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse RowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
               Select row
#Disable Warning BC42016
      Catch ex As Exception
#Enable Warning BC42016
        Throw New Exception("Linq filtering exception for TaxReturn_DependentExpense", ex)
      End Try

      If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
        Result.MasterData = Rows.CopyToDataTable
      Else
        ' CopyToDataTable fails on an empty sequence, so an empty result is given as a schema-only
        ' clone.
        Result.MasterData = MasterData.Clone
      End If

    Else
      Result.MasterData = MasterData.Copy
    End If

    Return Result

  End Function

End Class
End Namespace
