' Holds the currency, date range and rate-source filters for a cached exchange-rate-date result
' and turns them into SQL input parameters. ApplyLinq derives a narrower entry from an already
' loaded one. It filters this entry's MasterData rows in memory by currency and source rather than
' querying again, and carries the base-class cache settings across.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExchangeRateDate
  Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem
    
#Region " Properties"
    Public Property CurrencyID As Integer?
    Public Property DateFrom As DateTime?
    Public Property DateTo As DateTime?
    Public Property ExchangeRateSourceID As Integer?
      
    ''' <summary>
    ''' Each read builds a new list of four input parameters from the current property values, in
    ''' the same order as the properties.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From
          {ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID),
              ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
              ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
              ParameterHelper.CreateParameter("ExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateSourceID)}
      End Get
    End Property
    
    ''' <summary>
    ''' Returns a separate list holding the same parameter objects, so adding to or removing from it
    ''' leaves SQLParameters unchanged.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim paramList As New List(Of SqlParameter)
        paramList.AddRange(SQLParameters)
        Return paramList
      End Get
    End Property
    
#End Region
    
#Region " Constructors"
    
    Public Sub New()
    End Sub
    
    Public Sub New(CurrencyID As Integer?, DateFrom As DateTime?, DateTo As DateTime?, ExchangeRateSourceID As Integer?)
      Me.CurrencyID = CurrencyID
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.ExchangeRateSourceID = ExchangeRateSourceID
    End Sub
    
#End Region
    
#Region " Functions"
    
    Public Function ApplyLinq(CurrencyID As Integer?, ExchangeRateSourceID As Integer?) As CacheItem
      ' The date range is inherited from this entry and is not applied by the row filter below;
      ' only currency and source come from the arguments.
      Dim newCacheItem As New CacheItem(Me.CurrencyID, DateFrom, DateTo, Me.ExchangeRateSourceID)
      newCacheItem.CurrencyID = CurrencyID
      newCacheItem.ExchangeRateSourceID = ExchangeRateSourceID
      ' Copying identity, expiry and procedure details keeps the filtered entry tied to the same
      ' cache slot and lifetime.
      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName
      newCacheItem.RootDisplayName = RootDisplayName
      newCacheItem.IsMaxRows = IsMaxRows
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim linqDS As IEnumerable(Of DataRow)
        Try
          ' A Nothing argument matches every row. For example, CurrencyID 5 with
          ' ExchangeRateSourceID Nothing keeps CURRENCYID 5 rows from any source.
          linqDS = (From row In MasterData
             Where (newCacheItem.CurrencyID Is Nothing OrElse (newCacheItem.CurrencyID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CURRENCYID) = newCacheItem.CurrencyID)) AndAlso (newCacheItem.ExchangeRateSourceID Is Nothing OrElse (newCacheItem.ExchangeRateSourceID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.EXCHANGERATESOURCEID) = newCacheItem.ExchangeRateSourceID))
             Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ExchangeRateDate", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so no matches instead yield Clone: the same
        ' columns with no rows.
        If linqDS IsNot Nothing AndAlso linqDS.Count > 0 Then
          newCacheItem.MasterData = linqDS.CopyToDataTable
        Else
          newCacheItem.MasterData = MasterData.Clone()
        End If
      Else
        ' Copy duplicates both schema and rows, so the new entry never shares a table with this
        ' one.
        newCacheItem.MasterData = MasterData.Copy()
      End If
      Return newCacheItem
    End Function
    
#End Region
    
  End Class
End Namespace
