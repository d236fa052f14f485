' Cache entry for one usp_GetTaxPayment_NonUSSimpleList result, matched by TaxReturnID, whose
' ApplyLinq produces a per-user view of the cached rows.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPayment_NonUSSimpleList

Public Class CacheItem : Inherits Framework.CacheItem

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Rebuilt on every read, so each caller receives new SqlParameter objects.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Holds the same parameters as SQLParameters, in a new list.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim linqParameterList As New List(Of SqlParameter)

      linqParameterList.AddRange(SQLParameters)

      Return linqParameterList
    End Get
  End Property

  Sub New()

  End Sub

  Sub New(
    TaxReturnID As Integer?
  )
    Me.TaxReturnID = TaxReturnID
  End Sub

  ''' <summary>
  ''' Copies the cache metadata onto a new item and gives it its own table, so the cached MasterData
  ''' is never modified. With a WebUID, rows are filtered by the CLIENTID values that RowSecurity
  ''' returns for that user. A row is kept when its CLIENTID is null or appears in that list.
  ''' Example: with client ids 5 and 7, rows with CLIENTID 5, 9 and null keep only 5 and null.
  ''' </summary>
  Public Function ApplyLinq(WebUID As Integer?) As CacheItem

    Dim filteredItem As CacheItem = New CacheItem(TaxReturnID)

    filteredItem.CacheItemID = CacheItemID
    filteredItem.CacheExpiryMins = CacheExpiryMins
    filteredItem.ExpiryDateTime = ExpiryDateTime
    filteredItem.ProcName = ProcName
    filteredItem.RootName = RootName
    filteredItem.RootDisplayName = RootDisplayName
    filteredItem.IsMaxRows = IsMaxRows

    Dim clientIDs As List(Of Integer?) = New List(Of Integer?)
    If WebUID.HasValue Then
      clientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
    End If

    If WebUID.HasValue Then
      Dim filteredRows As IEnumerable(Of DataRow)
      Try

        filteredRows = From row In MasterData.AsEnumerable
                       Where If(WebUID.HasValue,
                               If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                  clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                  True),
                               True)
                       Select row

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxPayment_NonUSSimpleList", ex)
      End Try

      ' When no row survives, Clone supplies an empty table with the same columns, because
      ' CopyToDataTable cannot build a table from an empty sequence.
      If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
        filteredItem.MasterData = filteredRows.CopyToDataTable()
      Else
        filteredItem.MasterData = MasterData.Clone()
      End If
    Else
      ' Without a WebUID the whole table is copied, still leaving the cached one untouched.
      filteredItem.MasterData = MasterData.Copy
    End If

    Return filteredItem
  End Function

End Class

End Namespace
