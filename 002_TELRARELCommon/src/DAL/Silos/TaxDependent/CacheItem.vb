Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependent

''' <summary>
''' Cache entry for one TaxDependent query, keyed by TaxDependentID. The unfiltered result is held
''' in MasterData and shared between callers.
''' </summary>
Public Class CacheItem
  Inherits Framework.CacheItem

#Region "TokenFields"

  Private _TaxDependentID As Nullable(Of Integer)
  Public Property TaxDependentID As Nullable(Of Integer)
    Get
      Return _TaxDependentID
    End Get
    Set(ByVal value As Nullable(Of Integer))
      _TaxDependentID = value
    End Set
  End Property

#End Region


#Region "Filter Parameters"


  ''' <summary>
  ''' A new list is built on every read, so adding to the returned list never changes this item.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxDependentID", SqlDbType.Int, ParameterDirection.Input, TaxDependentID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

#End Region


#Region "Constructs"

  Public Sub New()

  End Sub

  Public Sub New(TaxDependentID As Nullable(Of Integer))

    Me.TaxDependentID = TaxDependentID

  End Sub

#End Region


#Region "Linq"

  ''' <summary>
  ''' Returns a new item and leaves this one unchanged. The cached MasterData stays unfiltered, so
  ''' other users can still be served from it. When WebUID is Nothing, no client filter is applied.
  ''' </summary>
  Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem
    'Construct a new cacheItem with masterData that is filtered by linq by clientid

    'cache the existing params before creating new filtered cahceItem from the existing one
    Dim cachedItem As New CacheItem(Me.TaxDependentID)
    ' Copying the cache metadata lets the caller see the same ID, expiry and max-rows flag as the
    ' cached entry.
    cachedItem.CacheItemID = Me.CacheItemID
    cachedItem.CacheExpiryMins = Me.CacheExpiryMins
    cachedItem.ExpiryDateTime = Me.ExpiryDateTime
    cachedItem.ProcName = Me.ProcName
    cachedItem.RootName = Me.RootName
    cachedItem.RootDisplayName = Me.RootDisplayName
    cachedItem.IsMaxRows = Me.IsMaxRows


    'Get claimed security clients into a list from RowSecurity
    Dim clientIDs As New List(Of Nullable(Of Integer))

    If WebUID.HasValue Then
      ' These are the client IDs the user may see, taken from RowSecurity with duplicates removed.
      clientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    'Does this data family require any filters?
    'perform the linq here based on above: as dictated
    If WebUID.HasValue Then

      'perform the data source filter applied by linq "where" statement
      Dim filteredMasterData As IEnumerable(Of DataRow)

      Try
        ' Rows with a null CLIENTID pass for every user. Other rows pass only if their client is
        ' in the list. For example, with clientIDs {3, 7}, CLIENTID 7 is kept, 5 is dropped and
        ' null is kept.
        filteredMasterData = (From row In MasterData.AsEnumerable.Where(Function(row) If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)) Select row)
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxDependent", ex)
      End Try

      If filteredMasterData IsNot Nothing AndAlso filteredMasterData.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, so the zero-row case takes the Clone branch
        ' instead.
        cachedItem.MasterData = filteredMasterData.CopyToDataTable
      Else
        'As the IEnumerable in filteredMasterData is empty(ie row count = 0), create an empty table with only column structures 
        cachedItem.MasterData = MasterData.Clone
      End If

      'else send the whole unfiltered masterData to the client (eg MLB data where roles have not yet been assigned).
    Else
      ' The caller gets a copy, so changes it makes never reach the cached table.
      cachedItem.MasterData = MasterData.Copy
    End If

    'If no rows for this client then return the empty cache

    Return cachedItem

  End Function

#End Region

End Class

End Namespace
