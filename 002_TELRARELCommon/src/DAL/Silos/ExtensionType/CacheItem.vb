' Holds one cached ExtensionType query: its three parameters, the SQL parameters built from them,
' and ApplyLinq, which turns a broader cached table into the rows a narrower request asked for.
' API.Get uses the parameter properties as the cache key and calls ApplyLinq on every successful
' return.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExtensionType
 Public Class CacheItem
  Inherits Framework.CacheItem
#Region "Parameters"
  ''' <summary>
  ''' These three values are both the proc inputs and the key that API.Get matches cached entries
  ''' on.
  ''' </summary>
  Property TaxAuthorityID As Integer?
  Property IsActive As Boolean = False
  Property FilterProjectTypeID As Integer?
#End Region
#Region "SQLParams"
  ''' <summary>
  ''' Builds a new parameter list on every read.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID),
                                                       Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                                                       Helpers.ParameterHelper.CreateParameter("FilterProjectTypeID", SqlDbType.Int, ParameterDirection.Input, FilterProjectTypeID)}
    End Get
  End Property
#End Region
#Region "Linq parameters"
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
      _LinqParameters.AddRange(SQLParameters)
      Return _LinqParameters
    End Get
  End Property
#End Region
#Region "Linq proc calls"
  Sub New()
  End Sub
  Sub New(TaxAuthorityID As Integer?, IsActive As Boolean, FilterProjectTypeID As Integer?)
    Me.TaxAuthorityID = TaxAuthorityID
    Me.IsActive = IsActive
    Me.FilterProjectTypeID = FilterProjectTypeID
  End Sub
  Public Function ApplyLinq(TaxAuthorityID As Integer?, IsActive As Boolean) As CacheItem
    ' Starts from this entry's values, then swaps in the requested TaxAuthorityID and IsActive so
    ' the filter below uses the request. FilterProjectTypeID is kept because Get only reuses
    ' entries where it matches.
    Dim cachedItem As New CacheItem(Me.TaxAuthorityID, Me.IsActive, FilterProjectTypeID)
    cachedItem.TaxAuthorityID = TaxAuthorityID
    cachedItem.IsActive = IsActive
    cachedItem.CacheItemID = CacheItemID
    cachedItem.CacheExpiryMins = CacheExpiryMins
    cachedItem.ExpiryDateTime = ExpiryDateTime
    cachedItem.ProcName = ProcName
    cachedItem.RootName = RootName
    cachedItem.RootDisplayName = RootDisplayName
    cachedItem.IsMaxRows = IsMaxRows
    If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
      Dim datRows As IEnumerable(Of DataRow)
      Try
        ' Nothing or False means no filter on that column. For example, a request for (12, True)
        ' keeps only rows with TAXAUTHORITYID 12 and ISACTIVE true. A null ISACTIVE cell cannot be
        ' read as Boolean and raises an error here.
        datRows = Me.MasterData.AsEnumerable.Where(Function(row) (cachedItem.TaxAuthorityID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = cachedItem.TaxAuthorityID) AndAlso
                                                                 (cachedItem.IsActive = False OrElse cachedItem.IsActive = row.Field(Of Boolean)(Fields.ISACTIVE))).Select(Function(row) row)
        ' ToList forces the query inside the Try, so column errors are wrapped with the silo name.
        datRows = datRows.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for ExtensionType", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so no matches yield Clone, an empty table
      ' with the same columns.
      If Not datRows Is Nothing AndAlso datRows.Count > 0 Then
        cachedItem.MasterData = datRows.CopyToDataTable
      Else
        cachedItem.MasterData = MasterData.Clone
      End If
    Else
      cachedItem.MasterData = MasterData.Copy
    End If
    Return cachedItem
  End Function
#End Region
 End Class

 ''' <summary>
 ''' Column names that ApplyLinq reads from the proc's result table.
 ''' </summary>
 Public Module Fields
  Public EXTENSIONDUEDAY As String = "EXTENSIONDUEDAY"
  Public EXTENSIONDUEMONTHID As String = "EXTENSIONDUEMONTHID"
  Public EXTENSIONTYPEID As String = "EXTENSIONTYPEID"
  Public EXTENSIONTYPENAME As String = "EXTENSIONTYPENAME"
  Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
  Public ISACTIVE As String = "ISACTIVE"
  Public FILTERPROJECTTYPEID As String = "FILTERPROJECTTYPEID"
  Public EXTENSIONDUEYEAROFFSET As String = "EXTENSIONDUEYEAROFFSET"
  Public HASEXTENSIONDUEDAY As String = "HASEXTENSIONDUEDAY"

 End Module
End Namespace
