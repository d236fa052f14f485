' Holds a cached TaxReturn_Gift result together with its TaxReturnID parameter and the result's
' column names. ApplyLinq gives callers a separate copy of the cached table, trimmed to the
' clients the web user may see, so the cached table is never filtered in place. The Fields module
' names the columns used by that filter and by callers.
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Gift
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Helpers
Imports System.Data.Common
Namespace DAL.Silos.TaxReturn_Gift

#Region "Cache"

Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem
  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Built fresh on each read, so it always carries the current TaxReturnID.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  'Include the SQLParameters in the Linq parameters
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' Copies into a new list, so a caller changing the returned list leaves SQLParameters
      ' untouched.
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
  ''' Returns a new CacheItem with the same settings, so the cached instance keeps its full table.
  ''' </summary>
  Public Function ApplyLinq(WebUID As Integer?) As CacheItem

    Dim Results As New CacheItem(TaxReturnID)
    Results.CacheItemID = CacheItemID
    Results.CacheExpiryMins = CacheExpiryMins
    Results.ExpiryDateTime = ExpiryDateTime
    Results.ProcName = ProcName
    Results.RootName = RootName
    Results.RootDisplayName = RootDisplayName
    Results.IsMaxRows = IsMaxRows

    Dim UserCurrentClientIDs As New List(Of Integer?)
    If WebUID.HasValue Then
      ' Client IDs the user may see come from the row security read, with repeats removed by
      ' DistinctValues.
      UserCurrentClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    'NOTE: You might need some of these joined tables to be left outer joins, for the sake of the linq filtering (when searching on null values)
    'See the RelationshipsForLeftOuterJoin help article.

    If WebUID.HasValue Then
      Dim FilteredRows As IEnumerable(Of DataRow)
      Try

        ' A row stays if its CLIENTID is null or is one of the user's client IDs. For example,
        ' with visible IDs 3 and 7, rows with CLIENTID 7 or null stay and a row with CLIENTID 5 is
        ' dropped.
        FilteredRows = From row In Me.MasterData
                       Where If(WebUID Is Nothing, True, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, UserCurrentClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                       Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxReturn_Gift", ex)
      End Try

      If FilteredRows IsNot Nothing AndAlso FilteredRows.Count > 0 Then
        Results.MasterData = FilteredRows.CopyToDataTable()
      Else
        ' CopyToDataTable cannot build a table from no rows, so an empty result uses Clone, which
        ' keeps the columns but no rows.
        Results.MasterData = MasterData.Clone()
      End If
    Else
      ' Without a WebUID nothing is filtered, but Copy still returns a separate table.
      Results.MasterData = MasterData.Copy()
    End If

    Return Results


  End Function
End Class

#End Region

#Region "Fields"

Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public GIVENGIFTYNANSWERID As String = "GIVENGIFTYNANSWERID"
  Public RECEIVEDCORPORATEGIFTYNANSWERID As String = "RECEIVEDCORPORATEGIFTYNANSWERID"
  Public RECEIVEDGIFTYNANSWERID As String = "RECEIVEDGIFTYNANSWERID"
  Public TAXRETURNID As String = "TAXRETURNID"

  Public HASTAXGIFT_FROMCORP As String = "HASTAXGIFT_FROMCORP"
  Public HASTAXGIFT_FROMPERSON As String = "HASTAXGIFT_FROMPERSON"
  Public HASTAXGIFT_TOPERSON As String = "HASTAXGIFT_TOPERSON"
  Public TAXYEAR As String = "TAXYEAR"
  Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
  Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public WINSCREENID As String = "WINSCREENID"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

End Module

#End Region

End Namespace
