' Wraps one cached result of a stored-procedure query keyed by TaxReturnID, and produces per-user
' filtered copies of it. SQLParameters builds the single TaxReturnID input parameter for the
' query. ApplyLinq clones the item's metadata into a new CacheItem and gives it its own MasterData
' table, narrowed by row security when a WebUID is given.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSEmployment

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Parameters passed to the stored proc
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list and parameter are built on every read, because a SqlParameter can belong to
        ' only one command's collection.
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Parameters used for Linq filtering
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim c As New List(Of SqlParameter)
        c.AddRange(SQLParameters)
        Return c
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a copy of this cache item filtered by the rows the user may see
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      ' The copy keeps the source's cache identity and expiry, and the source's MasterData is left
      ' untouched.
      Dim result As New CacheItem(TaxReturnID)
      result.CacheItemID = CacheItemID
      result.CacheExpiryMins = CacheExpiryMins
      result.ExpiryDateTime = ExpiryDateTime
      result.ProcName = ProcName
      result.RootName = RootName
      result.RootDisplayName = RootDisplayName
      result.IsMaxRows = IsMaxRows

      ' clients the user has row security access to
      Dim clientIDs As New List(Of Integer?)

      If WebUID.HasValue Then
        clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      If WebUID.HasValue Then

        Dim rows As IEnumerable(Of DataRow)

        Try
          ' Rows with a null CLIENTID are visible to every user. For example, with allowed client
          ' IDs {3, 7}, rows with CLIENTID 3, 7 or null are kept and a row with CLIENTID 5 is
          ' dropped.
          rows = From row In MasterData.AsEnumerable()
                 Where Not WebUID.HasValue OrElse
                   Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse
                   clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                 Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_NonUSEmployment", ex)
        End Try

        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          result.MasterData = rows.CopyToDataTable()
        Else
          ' CopyToDataTable throws on an empty sequence, so no visible rows gives an empty table
          ' with the same columns.
          result.MasterData = MasterData.Clone()
        End If

      Else
        ' Without a WebUID nothing is filtered, but a separate copy is still returned.
        result.MasterData = MasterData.Copy()
      End If

      Return result

    End Function

  End Class

End Namespace
