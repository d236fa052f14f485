' Holds one cached CurrencySeries result set, keyed by an optional CurrencyID and
' ExchangeRateSourceID. API.Get matches requests against these keys and sends them to
' usp_GetCurrencySeries through SQLParameters. It then calls ApplyLinq to hand callers a filtered
' copy keyed by what they asked for.
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlDbType

Namespace DAL.Silos.CurrencySeries
  Public Class CacheItem : Inherits DAL.Framework.CacheItem
    Public Property CurrencyID() As Integer?


    Public Property ExchangeRateSourceID() As Integer?


    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        ' Each read returns a new list holding new parameter objects, both keys in the same order.
        Return New List(Of SqlParameter) From
          {
            DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", Int, ParameterDirection.Input, CurrencyID),
            DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceID", Int, ParameterDirection.Input, ExchangeRateSourceID)
          }
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim list As New List(Of SqlParameter)
        list.AddRange(SQLParameters)

        Return list
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(CurrencyID As Integer?, ExchangeRateSourceID As Integer?)
      Me.CurrencyID = CurrencyID
      Me.ExchangeRateSourceID = ExchangeRateSourceID
    End Sub

    Public Function ApplyLinq(CurrencyID As Integer?, ExchangeRateSourceID As Integer?) As CacheItem
      ' The keys are overwritten with the request, so the result describes the request, not the
      ' cached superset it came from.
      Dim oCacheItem As New CacheItem(Me.CurrencyID, Me.ExchangeRateSourceID)
      oCacheItem.CurrencyID = CurrencyID
      oCacheItem.ExchangeRateSourceID = ExchangeRateSourceID
      oCacheItem.CacheItemID = CacheItemID
      oCacheItem.CacheExpiryMins = CacheExpiryMins
      oCacheItem.ExpiryDateTime = ExpiryDateTime
      oCacheItem.ProcName = ProcName
      oCacheItem.RootName = RootName
      oCacheItem.RootDisplayName = RootDisplayName
      oCacheItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        'Filter the data for each key
        Dim filteredData As IEnumerable(Of DataRow)
        Try
          ' Each key filters on its own, and Nothing means no restriction. For example, a request
          ' for (Nothing, 2) keeps every currency whose EXCHANGERATESOURCEID is 2.
          filteredData = (From row In MasterData
                          Where (oCacheItem.CurrencyID Is Nothing OrElse row.Field(Of Integer?)(Fields.CURRENCYID) = oCacheItem.CurrencyID) AndAlso (oCacheItem.ExchangeRateSourceID Is Nothing OrElse row.Field(Of Integer?)(Fields.EXCHANGERATESOURCEID) = oCacheItem.ExchangeRateSourceID)
                          Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for CurrencySeries", ex)
        End Try

        If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
          oCacheItem.MasterData = filteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws when no rows remain, so an empty clone with the same schema is
          ' returned instead.
          oCacheItem.MasterData = MasterData.Clone()
        End If
      Else
        oCacheItem.MasterData = MasterData.Copy
      End If

      Return oCacheItem
    End Function
  End Class
End Namespace
