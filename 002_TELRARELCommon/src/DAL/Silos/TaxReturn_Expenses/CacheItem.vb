' Extends the framework cache item with the TaxReturnID that keys tax-return expense reads, builds
' the stored-procedure parameter from that id, and can produce a row-security-filtered copy of its
' cached data. ApplyLinq copies this item's settings into a new item and gives it its own table,
' so filtering never changes the cached original's rows.
Option Strict On
Option Explicit On

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Expenses
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Expenses

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds a new list on every read, so each caller gets its own parameter objects.
        Return New List(Of SqlClient.SqlParameter) From
            {
                Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim lst As New List(Of SqlClient.SqlParameter)

        lst.AddRange(SQLParameters)

        Return lst
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID

    End Sub

    ''' <summary>
    ''' Returns a new item with the same settings. With a WebUID, a row is kept when its CLIENTID is
    ''' null or is in the user's allowed client list. For example, allowed {3, 7} keeps rows with 3,
    ''' 7 or null and drops a row with 5.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      Dim newCacheItem As New CacheItem(Me.TaxReturnID) With
            {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

      'Get the Client security
      Dim listCLIENTID As New List(Of Integer?)
      If WebUID.HasValue Then
        listCLIENTID = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If

      'Apply the row security filtering
      If WebUID.HasValue Then
        Dim filteredRows As IEnumerable(Of DataRow)
        Try
          filteredRows = (From row As DataRow In MasterData
                          Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse listCLIENTID.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                          Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_Expenses", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone is used
        ' instead: a table with the same columns and no rows.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          newCacheItem.MasterData = filteredRows.CopyToDataTable
        Else
          newCacheItem.MasterData = MasterData.Clone
        End If

      Else
        ' Without a WebUID, every row is copied.
        newCacheItem.MasterData = MasterData.Copy
      End If

      Return newCacheItem

    End Function

  End Class

End Namespace
