' Holds one cached TaxHousehold result set, keyed by a nullable TaxHouseholdID, and builds the
' stored-procedure parameter from that key. ApplyLinq produces a filtered copy of the cached rows
' for each caller. It copies the cache metadata onto a new item and narrows the rows to those the
' given WebUID may see through row security. Each of its branches gives the new item its own
' table, so the cached table is not handed out. The Fields module supplies the column names the
' filter reads.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxHousehold
  Public Class CacheItem
    Inherits Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' Key of the cached result and the sole value behind the query parameter built below.
    ''' </summary>
    Property TaxHouseholdID As Integer?

    ' ReSharper disable once UnusedMember.Global
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxHouseholdID", SqlDbType.Int, ParameterDirection.Input, Me.TaxHouseholdID)
          }
      End Get
    End Property

    ''' <summary>
    ''' Builds a new list from SQLParameters; this item has no filter-only parameters, so the list
    ''' holds just the TaxHouseholdID parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim this As New List(Of SqlParameter)
        this.AddRange(SQLParameters)
        Return this
      End Get
    End Property


    Sub New()
    End Sub

    Sub New(ByVal TaxHouseholdID As Integer?)
      Me.TaxHouseholdID = TaxHouseholdID
    End Sub


    ' ReSharper disable once UnusedMember.Global
    Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
      ' The returned item is a new object carrying the same key and cache metadata, so filtering
      ' leaves the cached item untouched.
      Dim this As New CacheItem(TaxHouseholdID)
      this.CacheItemID = CacheItemID
      this.CacheExpiryMins = CacheExpiryMins
      this.ExpiryDateTime = ExpiryDateTime
      this.ProcName = ProcName
      this.RootName = RootName
      this.RootDisplayName = RootDisplayName
      this.IsMaxRows = IsMaxRows

      Dim thisClientList As New List(Of Integer?)
      If WebUID.HasValue Then
        ' Client IDs this web user may see: the CLIENTID values from the row-security lookup,
        ' reduced by DistinctValues.
        thisClientList = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
      End If

      If WebUID.HasValue Then

        'apply the linq select to the master data
        Dim linqData As IEnumerable(Of DataRow) = Nothing
        ' Keeps rows with no CLIENTID or with one the user may see; for example, visible IDs {3,
        ' 7} and rows with CLIENTID 3, 5 and null keep the rows for 3 and null.
        Try
          ' ReSharper disable once ReplaceWithSimplerStringReplace
          linqData = From row In MasterData
                     Where
                       (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse thisClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                     Select row
        Catch ex As System.Exception
          Throw New System.Exception("Linq filtering exception for TaxHousehold", ex)
        End Try
        'take the filtered list
        If linqData IsNot Nothing AndAlso linqData.Count > 0 Then
          this.MasterData = linqData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result becomes a schema-only
          ' clone with the cached columns.
          this.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Without a WebUID no security filter applies, and the caller gets a full copy of the
        ' cached rows.
        this.MasterData = MasterData.Copy
      End If

      Return this
    End Function


  End Class

  ''' <summary>
  ''' Column-name constants for the TaxHousehold result; ApplyLinq reads CLIENTID from here for the
  ''' row-security filter.
  ''' </summary>
  Public Module Fields
    Public HOUSEHOLDDAYS As String = "HOUSEHOLDDAYS"
    Public HOUSEHOLDMEMBERNAME As String = "HOUSEHOLDMEMBERNAME"
    Public TAXHOUSEHOLDID As String = "TAXHOUSEHOLDID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public OTHERRELATIONSHIPTEXT As String = "OTHERRELATIONSHIPTEXT"
    Public TAXRELATIONSHIPID As String = "TAXRELATIONSHIPID"
    Public COMPOSITERELATIONSHIPTEXT As String = "COMPOSITERELATIONSHIPTEXT"
    Public CLIENTID As String = "CLIENTID"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public LASTNAME As String = "LASTNAME"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public VERSIONNO As String = "VERSIONNO"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public ENDDATE As String = "ENDDATE"
    Public STARTDATE As String = "STARTDATE"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
End Module
End Namespace
