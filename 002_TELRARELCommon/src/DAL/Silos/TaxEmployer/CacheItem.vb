' Holds one cached TaxEmployer result set keyed by TaxEmployerID and makes per-user filtered
' copies of it. SQLParameters turns the key into the stored procedure's single input parameter,
' and LinqParameters repeats those parameters. ApplyLinq builds a new item with the same cache
' metadata and a row subset limited to the user's clients, leaving this item's MasterData
' unchanged.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployer

  Public Class CacheItem
    Inherits Framework.CacheItem

    Property TaxEmployerID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim returnValue As New List(Of SqlParameter) From {
              Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID)
          }
        Return returnValue
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim returnValue As New List(Of SqlParameter)
        returnValue.AddRange(SQLParameters)
        'add any fixed call parameters not defined on the Stored Procedure below
        Return returnValue
      End Get
    End Property
    Public Sub New()

    End Sub

    Public Sub New(TaxEmployerID As Integer?)
      Me.TaxEmployerID = TaxEmployerID
    End Sub

    ''' <summary>
    ''' Copies the cache metadata onto a new item, then picks rows by the client IDs the user may
    ''' see; MasterData must already be loaded.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim oCacheItemLinq As New CacheItem(TaxEmployerID)
      With oCacheItemLinq
        .CacheItemID = Me.CacheItemID
        .CacheExpiryMins = Me.CacheExpiryMins
        .ExpiryDateTime = Me.ExpiryDateTime
        .ProcName = Me.ProcName
        .RootName = Me.RootName
        .RootDisplayName = Me.RootDisplayName
        .IsMaxRows = Me.IsMaxRows
      End With

      'now clause on call parameters
      Dim clientIDs As New List(Of Integer?)
      If WebUID.HasValue Then
        ' Distinct CLIENTID values from the user's row-security records; when WebUID has no value
        ' the list stays empty and is not read.
        clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      If WebUID.HasValue Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A row passes if its CLIENTID is null or among the user's client IDs. Example: IDs {5,
          ' 7} keep rows with CLIENTID 5 or null and drop a row with 9.
          rows = (From row As DataRow In Me.MasterData Where _
                  (WebUID Is Nothing OrElse row.Field(Of Integer?)(TaxEmployer.Fields.CLIENTID) Is Nothing OrElse
                    clientIDs.Contains(row.Field(Of Integer?)(TaxEmployer.Fields.CLIENTID)))
                  Select row)

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxEmployer", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives an empty
        ' table with the cached columns.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          oCacheItemLinq.MasterData = rows.CopyToDataTable
        Else
          oCacheItemLinq.MasterData = Me.MasterData.Clone
        End If

      Else
        ' Without a WebUID every row is returned, as a full copy so the caller can't change the
        ' cached table.
        oCacheItemLinq.MasterData = Me.MasterData.Copy
      End If

      Return oCacheItemLinq

    End Function

  End Class


End Namespace
