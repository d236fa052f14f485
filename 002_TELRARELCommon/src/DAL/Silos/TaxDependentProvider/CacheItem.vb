' Holds a cached TaxDependentProvider result set, keyed by an optional TaxDependentProviderID, and
' builds filtered copies of it for each caller. SQLParameters turns the ID into the stored
' procedure parameter. ApplyLinq copies the cache metadata into a new item and, when a WebUID is
' given, narrows its MasterData by row security. The cached item's own table is left untouched.
Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.Linq.DALLinqF

Namespace DAL.Silos.TaxDependentProvider

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    '############################################################################

    Public Property TaxDependentProviderID As Integer?


#End Region

#Region "Parameters"
    '############################################################################

    ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list is built on each read, holding one Int input parameter named
        ' TaxDependentProviderID whose value may be Nothing.
        Return New List(Of SqlParameter) From {
          CreateParameter("TaxDependentProviderID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxDependentProviderID)
        }
      End Get
    End Property

    ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' Holds the same entries as SQLParameters, because this item adds no extra filter
        ' parameters.
        Dim kvl As New List(Of SqlParameter)
        kvl.AddRange(SQLParameters)
        Return kvl
      End Get
    End Property

#End Region

#Region "Methods"
    '############################################################################

    Sub New()

    End Sub

    Sub New(TaxDependentProviderID As Integer?)
      Me.TaxDependentProviderID = TaxDependentProviderID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim filteredList As CacheItem

      ' create 2 copy
      filteredList = New CacheItem(TaxDependentProviderID)

      ' 1.) general properties
      filteredList.CacheItemID = Me.CacheItemID
      filteredList.CacheExpiryMins = Me.CacheExpiryMins
      filteredList.ExpiryDateTime = Me.ExpiryDateTime
      filteredList.ProcName = Me.ProcName
      filteredList.RootName = Me.RootName
      filteredList.RootDisplayName = Me.RootDisplayName
      filteredList.IsMaxRows = Me.IsMaxRows

      ' RowSecurity code


      Dim rsclientid As New List(Of Integer?)
      ' load secure clients if needed
      If WebUID.HasValue Then
        ' Collects the CLIENTID values from the row-security data loaded for this WebUID; rows are
        ' matched against this list below.
        rsclientid = DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If


      ' linq region start
      If WebUID.HasValue Then
        Dim dra As IEnumerable(Of DataRow)
        Try
          ' A row with a null CLIENTID is always kept, and any other row only if its CLIENTID is
          ' in rsclientid. For example, with {5, 7}, a row with 5 stays and a row with 9 is
          ' dropped.
          dra = From row In MasterData
                Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, rsclientid.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxDependentProvider", ex)
        End Try

        ' at least 1 entity returned 
        If Not dra Is Nothing AndAlso dra.Count > 0 Then
          ' When nothing matches, Clone returns an empty table with the same columns, so callers
          ' still get the schema.
          filteredList.MasterData = dra.CopyToDataTable()
        Else
          ' reflect no rows returned
          filteredList.MasterData = Me.MasterData.Clone
        End If

      Else
        ' Without a WebUID no filtering is done, and Copy returns every row in a separate table.
        filteredList.MasterData = Me.MasterData.Copy
      End If

      Return filteredList
    End Function


#End Region

  End Class

End Namespace
