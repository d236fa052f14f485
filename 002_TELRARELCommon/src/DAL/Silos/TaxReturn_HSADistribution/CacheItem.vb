' Holds one cached result set of HSA distribution rows, keyed by an optional tax return ID, and
' produces per-user views of it. Callers fill MasterData and the pass-through properties.
' ApplyLinq then returns a new item whose table is either a full copy or a copy restricted by row
' security, so the cached DataTable itself is never returned.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_HSADistribution
	Public Class CacheItem
		Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?


#Region "SQLParameters"

  ''' <summary>
  ''' Builds a new list on each read, holding the single TaxReturnID input parameter.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim resp as New List(Of SqlParameter) 
      resp.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      return resp
  End Get
End Property


Public ReadOnly Property LinqParameters As List(Of SqlParameter)
Get
  Dim resp as new List(Of SqlParameter)
  resp.AddRange(SQLParameters)
  Return resp
End Get
end Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

#Region "Apply Linq"

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      Dim masterDataList As IEnumerable(Of DataRow)
      Dim filteredTable As DataTable

#Region "Load security level lists into memory for a faster lookup"

    ' Stays empty when no WebUID is given, because the filter below only runs when one is.
    Dim rowSecurityClientIDs As New List(Of Integer?)
    If WebUID.HasValue Then
      rowSecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
    End If

#End Region

#Region "ApplyLinq"

      Dim resp As New CacheItem(TaxReturnID)

#Region "Pass these properties straight through"

    resp.CacheItemID = CacheItemID
    resp.CacheExpiryMins = CacheExpiryMins
    resp.ExpiryDateTime = ExpiryDateTime
    resp.ProcName = ProcName
    resp.RootName = RootName
    resp.RootDisplayName = RootDisplayName
    resp.IsMaxRows = IsMaxRows

#End Region

      If WebUID.HasValue Then
        Try
          ' Keeps rows whose CLIENTID is null or is in the user's permitted list. For example,
          ' with permitted IDs {5, 7}, rows with CLIENTID 5, 9 and null keep 5 and null.
          masterDataList = From row In MasterData.AsEnumerable
                     Where Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse rowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                     Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxReturn_HSADistribution", ex)
        End Try
        If masterDataList IsNot Nothing AndAlso masterDataList.Count > 0 Then
          filteredTable = masterDataList.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result becomes a schema-only
          ' clone instead.
          filteredTable = MasterData.Clone
        End If
        resp.MasterData = filteredTable

      Else
        resp.MasterData = MasterData.Copy
      End If


#End Region

      Return resp

    End Function

#End Region

	End Class
End Namespace
