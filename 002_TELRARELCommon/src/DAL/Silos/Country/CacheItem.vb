' Carries one country lookup: its four filter values, the SQL parameters built from them for
' usp_GetCountry, and the data and cache settings inherited from Framework.CacheItem. API.Get
' caches an instance holding the full procedure result. It then calls ApplyLinq with the request's
' filters to produce a separate item whose table holds only the matching rows. Callers therefore
' get their own table rather than the cached one.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.Country
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property CountryID As Integer?
  Public Property IsNotUS As Boolean
  Public Property IsISO3166Country As Boolean
  Public Property IsStandardCountry As Boolean

  ''' <summary>
  ''' Builds a new list on each read, one input parameter per filter, so each new SqlCommand gets
  ''' its own parameter objects.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID),
        ParameterHelper.CreateParameter("IsNotUS", SqlDbType.Bit, ParameterDirection.Input, IsNotUS),
        ParameterHelper.CreateParameter("IsISO3166Country", SqlDbType.Bit, ParameterDirection.Input, IsISO3166Country),
        ParameterHelper.CreateParameter("IsStandardCountry", SqlDbType.Bit, ParameterDirection.Input, IsStandardCountry)
      }
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the same four parameters as SQLParameters.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameterList As New List(Of SqlParameter)
      parameterList.AddRange(SQLParameters)
      Return parameterList
    End Get
  End Property

  Public Sub New()

  End Sub

  Public Sub New(
    CountryID As Integer?,
    IsNotUS As Boolean,
    IsISO3166Country As Boolean,
    IsStandardCountry As Boolean
    )
    Me.CountryID = CountryID
    Me.IsNotUS = IsNotUS
    Me.IsISO3166Country = IsISO3166Country
    Me.IsStandardCountry = IsStandardCountry
  End Sub

  ''' <summary>
  ''' Builds a fresh item that carries the request's filters and this entry's cache metadata, then
  ''' fills its table from this entry's MasterData.
  ''' </summary>
  Overloads Function ApplyLinq(
    CountryID As Integer?,
    IsNotUS As Boolean,
    IsISO3166Country As Boolean,
    IsStandardCountry As Boolean
    ) As CacheItem

    Dim newCacheItem As New CacheItem(
      Me.CountryID,
    Me.IsNotUS,
    Me.IsISO3166Country,
    Me.IsStandardCountry
    )

    ' The request's filters replace the cached ones, so the result reports what was asked for
    ' rather than what was cached.
    newCacheItem.CountryID = CountryID
    newCacheItem.IsNotUS = IsNotUS
    newCacheItem.IsISO3166Country = IsISO3166Country
    newCacheItem.IsStandardCountry = IsStandardCountry

    newCacheItem.CacheItemID = CacheItemID
    newCacheItem.CacheExpiryMins = CacheExpiryMins
    newCacheItem.ExpiryDateTime = ExpiryDateTime
    newCacheItem.ProcName = ProcName
    newCacheItem.RootName = RootName
    newCacheItem.RootDisplayName = RootDisplayName
    newCacheItem.IsMaxRows = IsMaxRows

    If (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

      'LinqCode
      Dim FilteredDataRows As IEnumerable(Of DataRow)

      Try

        ' An unset CountryID or a False flag adds no condition, and a True flag keeps only rows
        ' whose column is True; from a cached table of all countries, a request with IsNotUS True
        ' keeps only rows with ISNOTUS True.
        FilteredDataRows = MasterData.AsEnumerable().Where(Function(row) (
          If(
            newCacheItem.CountryID IsNot Nothing,
            If(newCacheItem.CountryID Is Nothing, False, row.Field(Of Integer?)(Fields.COUNTRYID) = newCacheItem.CountryID),
            True) AndAlso
          If(
            newCacheItem.IsNotUS,
            newCacheItem.IsNotUS AndAlso row.Field(Of Boolean)(Fields.ISNOTUS),
            True) AndAlso
          If(
            newCacheItem.IsISO3166Country,
            newCacheItem.IsISO3166Country AndAlso row.Field(Of Boolean)(Fields.ISISO3166COUNTRY),
            True) AndAlso
          If(
            newCacheItem.IsStandardCountry,
            newCacheItem.IsStandardCountry AndAlso row.Field(Of Boolean)(Fields.ISSTANDARDCOUNTRY),
            True))).Select(Function(row) row)

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Country", ex)
      End Try

      ' With no matching rows, Clone gives an empty table with the same columns, because
      ' CopyToDataTable throws on an empty sequence.
      If FilteredDataRows IsNot Nothing AndAlso FilteredDataRows.Count > 0 Then
        newCacheItem.MasterData = FilteredDataRows.CopyToDataTable
      Else
        newCacheItem.MasterData = Me.MasterData.Clone
      End If

    Else
      newCacheItem.MasterData = Me.MasterData.Copy
    End If

    Return newCacheItem

  End Function

End Class
End Namespace
