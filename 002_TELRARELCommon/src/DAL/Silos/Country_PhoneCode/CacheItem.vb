' Holds one cached Country_PhoneCode result set, keyed by an optional CountryID. SQLParameters
' passes that key to the stored procedure. ApplyLinq later copies the cache metadata into a new
' item and filters MasterData by the requested key, so a broad cached set can answer a narrower
' request.
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlDbType

Namespace DAL.Silos.Country_PhoneCode
  Public Class CacheItem : Inherits DAL.Framework.CacheItem
    Public Property CountryID() As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From
          {
            DAL.Helpers.ParameterHelper.CreateParameter("CountryID", Int, ParameterDirection.Input, CountryID)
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

    Public Sub New(CountryID As Integer?)
      Me.CountryID = CountryID
    End Sub

    Public Function ApplyLinq(CountryID As Integer?) As CacheItem
      ' The new item is built from this item's key and then given the requested key, so it
      ' describes the request rather than what was cached. For example, a cache for all countries
      ' (Nothing) asked for 44 comes back keyed 44.
      Dim oCacheItem As New CacheItem(Me.CountryID)
      oCacheItem.CountryID = CountryID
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
          ' A Nothing key keeps every row; otherwise only rows whose COUNTRYID equals the
          ' requested value pass.
          filteredData = (From row In MasterData
                          Where (oCacheItem.CountryID Is Nothing OrElse row.Field(Of Integer?)(Fields.COUNTRYID) = oCacheItem.CountryID)
                          Select row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Country_PhoneCode", ex)
        End Try

        If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
          oCacheItem.MasterData = filteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty row sequence, so when nothing matches, an empty
          ' clone with the same columns is used instead.
          oCacheItem.MasterData = MasterData.Clone()
        End If
      Else
        oCacheItem.MasterData = MasterData.Copy
      End If

      Return oCacheItem
    End Function
  End Class
End Namespace
