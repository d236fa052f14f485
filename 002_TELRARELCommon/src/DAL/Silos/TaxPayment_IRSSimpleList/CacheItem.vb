' One cached TaxPayment_IRSSimpleList result keyed by TaxReturnID, which also supplies the
' procedure's only SQL parameter. API stores instances in its cache and returns ApplyLinq copies,
' so callers receive a new DataTable rather than the cached one.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxPayment_IRSSimpleList
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TaxReturnID As Int32?

  ''' <summary>
  ''' A new list is built on each read because a SqlParameter cannot belong to two command
  ''' collections at once.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
      ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim result = New List(Of SqlParameter)
      result.AddRange(SQLParameters)
      Return result
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal TaxReturnID As Int32?)
    Me.TaxReturnID = TaxReturnID
  End Sub

  Public Function ApplyLinq(ByVal WebUID As Int32?) As CacheItem

    'If WebUID is sent then we apply Row Based Security

    Dim result As New CacheItem(Me.TaxReturnID)
    result.CacheItemID = Me.CacheItemID
    result.CacheExpiryMins = Me.CacheExpiryMins
    result.ExpiryDateTime = Me.ExpiryDateTime
    result.ProcName = Me.ProcName
    result.RootName = Me.RootName
    result.RootDisplayName = Me.RootDisplayName
    result.IsMaxRows = Me.IsMaxRows

    Dim clientIDs As New List(Of Int32?)

    If (WebUID IsNot Nothing) Then
      ' These are the client IDs the row-security lookup returns for this user.
      clientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Int32?)(TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
    End If

    If (WebUID IsNot Nothing) Then

      Dim query As IEnumerable(Of DataRow)

      Try
        ' Rows without a CLIENTID or with a permitted one are kept: with permitted {4, 7}, rows
        ' with 4 or null stay and 9 is dropped.
        query = (From row In MasterData
                 Where (WebUID Is Nothing OrElse row.Field(Of Int32?)(Fields.CLIENTID).HasValue = False OrElse clientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID)))
                 Select row)
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxPayment_IRSSimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when every row is filtered out a
      ' schema-only Clone is returned instead.
      If query IsNot Nothing AndAlso query.Count > 0 Then
        result.MasterData = query.CopyToDataTable
      Else
        result.MasterData = Me.MasterData.Clone
      End If

    Else
      ' Without a WebUID the caller gets an unfiltered copy of every cached row.
      result.MasterData = Me.MasterData.Copy
    End If

    Return result

  End Function

End Class
End Namespace
