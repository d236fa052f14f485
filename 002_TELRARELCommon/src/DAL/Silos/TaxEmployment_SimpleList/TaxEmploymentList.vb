Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployment_SimpleList
	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem


#Region "Parameters"

		''' <summary>
		''' Optional filter keys: in ApplyLinq a Nothing value leaves that column unfiltered, and in
		''' SQLParameters it is passed through as the parameter value.
		''' </summary>
		Property TaxReturnID As Integer?
    Property TaxEmployerID As Integer?


		''' <summary>
		''' Builds a fresh list on every read, holding the two Int input parameters TaxReturnID and
		''' TaxEmployerID in that order.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim list As New List(Of SqlClient.SqlParameter)
        list.add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID) )
        list.add(DAL.Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, Me.TaxEmployerID) )
        Return list
			End Get
		End Property

    ''' <summary>
    ''' Returns a new list with the same two entries as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim list As New List(Of SqlClient.SqlParameter)
        list.AddRange(SQLParameters)
        Return list
      End Get
    End Property

#End Region


#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal TaxReturnID As Integer?, ByVal TaxEmployerID As Integer?)
			Me.TaxReturnID = TaxReturnID
      Me.TaxEmployerID = TaxEmployerID
    End Sub
#End Region

    Public Function ApplyLinq(ByVal TaxReturnID As Integer?, ByVal TaxEmployerID As Integer?,
                              ByVal WebUID As Integer?) As CacheItem


      'Do not cache a filtered subset result set - its not needed
      Dim li As New CacheItem(Me.TaxReturnID, Me.TaxEmployerID)
      ' The constructor's values taken from Me are replaced here, so the returned item carries the
      ' requested filter values rather than the source item's.
      li.TaxReturnID = TaxReturnID
      li.TaxEmployerID = TaxEmployerID

      'Copy Model


      li.CacheItemID = Me.CacheItemID
      ' Expiry, procedure and root metadata are copied so the filtered item reports the same cache
      ' settings as its source.
      li.CacheExpiryMins = Me.CacheExpiryMins
      li.ExpiryDateTime = Me.ExpiryDateTime
      li.ProcName = Me.ProcName
      li.RootName = Me.RootName
      li.RootDisplayName = Me.RootDisplayName
      li.IsMaxRows = Me.IsMaxRows


      ' Starts empty and is only consulted when WebUID has a value.
      Dim local_RowSecurityClientIDs As List(Of Integer?) = New List(Of Integer?)

      'Retrieve approved client IDs
      If WebUID.HasValue Then

        ' Collects the distinct CLIENTID values from the row security data returned for this
        ' WebUID.
        local_RowSecurityClientIDs = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(DAL.Silos.RowSecurity.Fields.CLIENTID)

      End If


      If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
        Dim row As IEnumerable(Of System.data.DataRow)
        Try

          ' A row is kept when its CLIENTID is approved (or null, or no WebUID is given) and it
          ' matches each non-Nothing filter. For example, TaxReturnID=5 with the other arguments
          ' Nothing keeps only rows whose TAXRETURNID is 5.
          row = (From data In MasterData
                 Where
                    If(WebUID.HasValue AndAlso data.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.CLIENTID) IsNot Nothing,
                        local_RowSecurityClientIDs.Contains(data.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.CLIENTID)), True) _
                    AndAlso If(li.TaxReturnID IsNot Nothing, If(li.TaxReturnID Is Nothing, False, data.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.TAXRETURNID) =
            li.TaxReturnID), True) _
                    AndAlso If(li.TaxEmployerID IsNot Nothing, If(li.TaxEmployerID Is Nothing, False, data.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.TAXEMPLOYERID) =
            li.TaxEmployerID), True)
                 Select data)

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxEmployment_SimpleList", ex)
        End Try
        ' The query is deferred, so its predicates run here when Count and CopyToDataTable
        ' enumerate it.
        If row IsNot Nothing AndAlso row.Count > 0 Then
          li.MasterData = row.CopyToDataTable
        Else
          ' CopyToDataTable cannot build a table from an empty sequence, so Clone supplies an
          ' empty table with the same schema.
          li.MasterData = Me.MasterData.Clone()
        End If
      Else
        'Copy the warehouse master table
        li.MasterData = Me.MasterData.Copy()
      End If
            Return li
    End Function

  End Class
  ''' <summary>
  ''' Column names used to read MasterData rows through Field(Of T).
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public TAXEMPLOYMENTID As String = "TAXEMPLOYMENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXEMPLOYMENTFULLNAME As String = "TAXEMPLOYMENTFULLNAME"
    Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module

End Namespace
