' Holds one cached set of TaxPFIC rows, keyed by a nullable TaxPFICID, and produces per-user
' filtered copies of it. ApplyLinq copies the source item's metadata into a new item. When a web
' user id is given, it keeps only the MasterData rows whose CLIENTID is null or appears in that
' user's row-security client list. Without a user id, it copies the whole table. SQLParameters
' supplies the single TaxPFICID input parameter, and LinqParameters returns those same parameters.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC

Public Class CacheItem

  Inherits Framework.CacheItem

  '########################################################################################################################
  '###   MEMBER VARIABLES
  '########################################################################################################################

  Public Property TaxPFICID As Integer?

  '########################################################################################################################
  '###   SQL PARAMETERS
  '########################################################################################################################

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      ' A null TaxPFICID is handed unchanged to ParameterHelper.CreateParameter, which decides how
      ' it reaches the database.
      params.Add(ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID))
      Return params
    End Get
  End Property

  '########################################################################################################################
  '###   LINQ PARAMETERS
  '########################################################################################################################

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      ' Each read builds a new list, so a caller can add to the returned list without changing
      ' what later reads return.
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  '########################################################################################################################
  '###   CONSTRUCTORS
  '########################################################################################################################

  Public Sub New()
  End Sub

  Public Sub New(TaxPFICID As Integer?)
    Me.TaxPFICID = TaxPFICID
  End Sub

  '########################################################################################################################
  '###   LINQ
  '########################################################################################################################

  ''' <summary>
  ''' Applies Linq filtering and returns a new filtered cacheitem
  ''' </summary>
  Public Function ApplyLinq(WebUID As Integer?) As CacheItem
    'Create a new filtered Cache object
    Dim filtered As New CacheItem(TaxPFICID)
    ' These metadata fields are copied one by one so the filtered item keeps the source's cache
    ' identity, expiry and proc details. A field added to the base type will not carry over unless
    ' it is added here.
    filtered.CacheItemID = CacheItemID
    filtered.CacheExpiryMins = CacheExpiryMins
    filtered.ExpiryDateTime = ExpiryDateTime
    filtered.ProcName = ProcName
    filtered.RootName = RootName
    filtered.RootDisplayName = RootDisplayName
    filtered.IsMaxRows = IsMaxRows

    'Row security filtering
    Dim RowSecurityClientIDList As New List(Of Integer?)
    If WebUID.HasValue Then
      ' The client ids are fetched once before filtering, so each row is only checked against this
      ' list instead of triggering its own security lookup.
      RowSecurityClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

    'Do we have Linq to apply?
    If WebUID.HasValue Then

      'Filter the data
      Dim filteredData As IEnumerable(Of DataRow)
      Try
        ' Rows with a null CLIENTID are always kept. For example, with the list {3, 7}, rows with
        ' CLIENTID 3, 7 or null remain and a row with 5 is dropped. If no rows match, Clone
        ' supplies an empty table with the same schema, because CopyToDataTable rejects an empty
        ' sequence.
        filteredData = (From row In MasterData
                        Where (If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, RowSecurityClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                        Select row)
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxPFIC", ex)
      End Try

      'Populate filtered data
      If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then filtered.MasterData = filteredData.CopyToDataTable Else filtered.MasterData = MasterData.Clone

    Else

      'Populate filtered data
      filtered.MasterData = MasterData.Copy

    End If

    'Return the filtered data
    Return filtered

  End Function

End Class
End Namespace
