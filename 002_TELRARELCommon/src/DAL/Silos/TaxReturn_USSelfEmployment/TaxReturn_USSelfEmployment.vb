' Loads and filters cached tax return self-employment rows according to the current user's row
' security. A CacheItem is keyed by TaxReturnID, turns that key into the single stored-procedure
' parameter, and holds the fetched MasterData. ApplyLinq returns a copy of the item whose rows are
' limited to the clients the given WebUID may see. Fields holds the column names that the filter
' and callers read.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_USSelfEmployment

#Region "Cache Classes"

Public Class CacheItem
  Inherits Framework.CacheItem

#Region "Overridden Properties"

  ''' <summary>
  ''' TaxReturnID is the only key that distinguishes one cache item from another of this type.
  ''' </summary>
  Private _TaxReturnID As Int32?
  Public Property TaxReturnID() As Int32?
    Get
      Return _TaxReturnID
    End Get
    Set(value As Int32?)
      _TaxReturnID = value
    End Set
  End Property

  ''' <summary>
  ''' A new list is built on every read, so a caller that adds to or executes these parameters never
  ''' alters the item's own set.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) _
        From {Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
    End Get
  End Property

  ''' <summary>
  ''' The list is copied from SQLParameters, so it holds the same single TaxReturnID parameter in a
  ''' separate list.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

#End Region

#Region "Constructors"

  Public Sub New
  End Sub

  Public Sub New(ByVal TaxReturnID As Int32?)
    Me.TaxReturnID = TaxReturnID
  End Sub

#End Region

#Region "General Functions"

  ''' <summary>
  ''' The new item copies the cache metadata, including IsMaxRows, but gets its own MasterData, so
  ''' filtering never changes the shared cached table.
  ''' </summary>
  Public Overloads Function ApplyLinq(ByVal WebUID As Int32?) As CacheItem
    Dim NewCache As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}

    Dim allowedClientIDs As New List(Of Int32?)
    ' The distinct CLIENTID values from the user's RowSecurity rows become the allow-list for the
    ' filter below.
    If WebUID IsNot Nothing Then allowedClientIDs = GeneralHelpers.DistinctValues(Of Int32?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

    If WebUID IsNot Nothing Then
      Dim filteredRows As IEnumerable(Of DataRow)
      Try
        ' A row with a null CLIENTID is always kept; any other row is kept only if its CLIENTID is
        ' in the allow-list.
        filteredRows = From row As DataRow In MasterData
                       Where If(WebUID IsNot Nothing AndAlso Not row.Field(Of Int32?)(Fields.CLIENTID) Is Nothing, allowedClientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID)), True)
                       Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxReturn_USSelfEmployment", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so when no rows pass, Clone supplies an empty
      ' table with the same columns.
      If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
        NewCache.MasterData = filteredRows.CopyToDataTable
      Else
        NewCache.MasterData = MasterData.Clone
      End If
    Else
      ' Without a WebUID no filtering happens, but a full copy is still returned so callers cannot
      ' modify the cached rows.
      NewCache.MasterData = MasterData.Copy
    End If

    Return NewCache
  End Function

#End Region

End Class

#End Region

#Region "ASPSilverV3 Fields"

''' <summary>
''' These are column names shared by the filter and by callers that read fields from the returned
''' rows.
''' </summary>
Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public USSELFEMPLOYMENTYNANSWERID As String = "USSELFEMPLOYMENTYNANSWERID"
  Public HASTAXRETURNFILE_USSELFEMPLOYMENT As String = "HASTAXRETURNFILE_USSELFEMPLOYMENT"
  Public TAXYEAR As String = "TAXYEAR"
  Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
  Public HASTAXSELFEMPLOYMENT_US As String = "HASTAXSELFEMPLOYMENT_US"
  Public WINSCREENID As String = "WINSCREENID"
  Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
  Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
  Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
  Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module

#End Region

End Namespace
