' Holds one cached usp_GetTaxInterest_NonUSSimpleList result keyed by TaxReturnID, and builds the
' view that API.Get returns on success. ApplyLinq never hands out the cached table: it returns a
' new item with the cache metadata and a copy of MasterData, filtered to the caller's clients when
' a WebUID is given.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers


Namespace DAL.Silos.TaxInterest_NonUSSimpleList
  Public Class CacheExpiry
    
  End Class
  
  <System.diagnostics.codeanalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TaxReturnID As Integer?
    
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
          }
      End Get
    End Property
    
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        With result
          .AddRange(SQLParameters)
        End With

        Return result
      End Get
    End Property
    
    Public Sub New()
    End Sub
    
    Public Sub New(ByVal TaxReturnID As Integer?)  
      Me.TaxReturnID = TaxReturnID
    End Sub
    
    ''' <summary>
    ''' Only the identity, expiry, naming and IsMaxRows values set below are copied onto the new
    ''' item.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID as Integer?) As CacheItem

      'Create a shallow instance of the CacheItem
      Dim result As New CacheItem(Me.TaxReturnID)
      With result
        .CacheItemID = Me.CacheItemID
        .CacheExpiryMins = Me.CacheExpiryMins
        .ExpiryDateTime = Me.ExpiryDateTime
        .ProcName = Me.ProcName
        .RootName = Me.RootName
        .RootDisplayName = Me.RootDisplayName
        .IsMaxRows = Me.IsMaxRows
      End With
      
      Dim validClientIDs As New List(Of Integer?)
      If WebUID.HasValue Then 
        ' These are the client IDs the user may see, taken as distinct CLIENTID values from the
        ' RowSecurity data for this WebUID.
        validClientIDs = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)
      End If

      
      If WebUID.HasValue Then
      
        'Apply Row Level Security to the Master Data
        Dim filteredRows As IEnumerable(Of DataRow)
        Try
          ' Rows with no CLIENTID are always kept, and others only if their client is listed; for
          ' example, allowed clients {5, 7} keep rows with 5 and Nothing but drop a row with 9.
          filteredRows = From row In Me.MasterData Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, validClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True) Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxInterest_NonUSSimpleList", ex)
        End Try
        ' CopyToDataTable fails on an empty sequence, so when no row passes the filter, Clone
        ' gives the same columns with no rows.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          result.MasterData = filteredRows.CopyToDataTable()
        Else
          result.MasterData = Me.MasterData.Clone() 'Just copy formatting and no rows
        End If
      Else
        ' Copy gives callers their own rows, so changes to the result never reach the cached
        ' table.
        result.MasterData = Me.MasterData.Copy()
      End If
      
      'New data set for the cache created, so exit the function and return this dataset
      Return result
    End Function
    
  End Class
End Namespace
