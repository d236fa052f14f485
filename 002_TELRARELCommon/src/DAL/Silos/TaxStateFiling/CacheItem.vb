Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxStateFiling
#Disable Warning IDE1006
  ''' <summary>
  ''' Cached result of a TaxStateFiling query, keyed by TaxStateFilingID. It adds the procedure's
  ''' parameters and a per-user row filter to the framework cache entry.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' Nothing is a valid key and is passed unchanged to CreateParameter as the procedure's
    ''' TaxStateFilingID argument.
    ''' </summary>
    Private _TaxStateFilingID As Integer?
    Property TaxStateFilingID() As Integer?
      Get
        Return _TaxStateFilingID
      End Get
      Set(value As Integer?)
        _TaxStateFilingID = value
      End Set
    End Property
    ''' <summary>
    ''' Builds a new list on every read, so callers can change it without touching the entry; it
    ''' holds the one Int input parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim newParameters = New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("TaxStateFilingID", SqlDbType.Int, ParameterDirection.Input, TaxStateFilingID)
        }
        Return newParameters
      End Get
    End Property
    ''' <summary>
    ''' Fresh copy of SQLParameters, so it holds the same single parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim newParameters = New List(Of SqlParameter)()
        newParameters.AddRange(SQLParameters)
        Return newParameters
      End Get
    End Property
    Sub New()

    End Sub
    ''' <summary>
    ''' Represents cached data
    ''' </summary>
    ''' <param name="TaxStateFilingID"></param>
    Sub New(TaxStateFilingID As Integer?)
      Me.TaxStateFilingID = TaxStateFilingID
    End Sub
    ''' <summary>
    ''' Returns a new entry with the same metadata, leaving this cached one untouched. With WebUID
    ''' Nothing all rows are copied. Otherwise a row is kept when its CLIENTID is null or is one of
    ''' the user's client IDs; for example, allowed IDs {3,7} keep rows with 3, 7 or null and drop
    ''' 5.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      ' this functions creates a new cacheitem object and then applys the security to the cacheitems data.
      ' if nothing is found then an empty table is added to the new cacheitem object

      Dim newCacheItem As New CacheItem(TaxStateFilingID)
      ' must copy the existing xxx_cacheitem over to the newly created cache item
      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName
      newCacheItem.RootDisplayName = RootDisplayName
      newCacheItem.IsMaxRows = IsMaxRows
      Dim ClientIDs As New List(Of Integer?)
      If WebUID IsNot Nothing Then
        ' Distinct CLIENTID values from the user's RowSecurity rows; the list stays empty when
        ' WebUID is Nothing.
        ClientIDs = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If
      If WebUID IsNot Nothing Then
        Dim secureFields As IEnumerable(Of DataRow)
        Try
          secureFields =
            From row In MasterData
            Where
              ' Rows with a null CLIENTID are visible to every user.
              WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
            Select
              row
        Catch ex As Exception
          Throw New Exception($"Linq filtering exception for {NameOf(TaxStateFiling)}", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so an empty result falls back to Clone,
        ' which keeps the columns but no rows.
        If secureFields IsNot Nothing AndAlso secureFields.Count > 0 Then
          newCacheItem.MasterData = secureFields.CopyToDataTable
        Else
          newCacheItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy duplicates schema and rows, so the caller cannot alter the cached table.
        newCacheItem.MasterData = MasterData.Copy
      End If
      Return newCacheItem
    End Function
  End Class
#Enable Warning IDE1006
End Namespace
