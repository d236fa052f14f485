' Holds one cached result set of a tax return's non-US private pension data, keyed by the
' TaxReturnID it was fetched for. That ID is also the only stored procedure parameter built from
' the item. ApplyLinq hands callers a new item with a new table instead of the cached MasterData,
' either copied whole or narrowed to the client IDs the given web user may see. The Fields module
' supplies the column names used for that filtering and by callers.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSPrivatePension

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Built fresh on every read from the current TaxReturnID, so changing TaxReturnID after
        ''' construction changes the parameter that gets sent.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
          Get
            Return (New List(Of SqlClient.SqlParameter)({
              DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
             }))
          End Get
        End Property

        ''' <summary>
        ''' A separate list holding a freshly built set of SQLParameters, so adding to it leaves
        ''' other callers' lists alone.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
          Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
          End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
          Me.TaxReturnID = TaxReturnID

        End Sub

        ''' <summary>
        ''' Builds a new CacheItem with this item's metadata and a new MasterData table, leaving the
        ''' cached table itself untouched.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

          Dim returnItem As New CacheItem(Me.TaxReturnID)
          returnItem.CacheItemID = Me.CacheItemID
          returnItem.CacheExpiryMins = Me.CacheExpiryMins
          returnItem.ExpiryDateTime = Me.ExpiryDateTime
          returnItem.ProcName = Me.ProcName
          returnItem.RootName = Me.RootName
          returnItem.RootDisplayName = Me.RootDisplayName
          returnItem.IsMaxRows = Me.IsMaxRows

          Dim CLIENTIDS_Linq As New List(Of Integer?)
          ' Distinct CLIENTID values from the web user's row-security data; the list stays empty
          ' when no WebUID is given.
          If WebUID.HasValue Then CLIENTIDS_Linq = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

          If WebUID.HasValue Then
            Dim returnRows As IEnumerable(Of DataRow)
            Try
              ' Rows with a null CLIENTID are always kept; others only when their client ID is
              ' allowed. With allowed IDs {7, 9}, rows with CLIENTID 7, 9 or null survive and
              ' CLIENTID 12 is dropped.
              returnRows = Me.MasterData.AsEnumerable.Where(Function(row) If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, CLIENTIDS_Linq.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)).Select(Function(row) row)
            Catch ex As Exception
              Throw New Exception("Linq filtering exception for TaxReturn_NonUSPrivatePension", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so the empty case is routed to the
            ' other branch.
            If returnRows IsNot Nothing AndAlso returnRows.Count > 0 Then
              returnItem.MasterData = returnRows.CopyToDataTable
            Else
              ' Clone keeps the columns but no rows, so a user allowed to see nothing still gets
              ' the right schema.
              returnItem.MasterData = Me.MasterData.Clone
            End If
          Else
            ' Without a web user no filtering applies and all rows are copied.
            returnItem.MasterData = Me.MasterData.Copy
          End If

          Return returnItem
        End Function

    End Class

    ''' <summary>
    ''' Column names used to read fields from MasterData rows; CLIENTID drives the filter in
    ''' ApplyLinq.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public NONUSPRIVATEPENSIONNOTES As String = "NONUSPRIVATEPENSIONNOTES"
        Public NONUSPRIVATEPENSIONYNANSWERID As String = "NONUSPRIVATEPENSIONYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module

End Namespace
