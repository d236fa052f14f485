Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxEmployer_SimpleList

''' <summary>
''' Holds the TaxEmployerID and TaxReturnID keys of one cached simple list and filters its rows per
''' call.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem


#Region "Input Parameters"
	Public Property TaxEmployerID As Integer?
	Public Property TaxReturnID As Integer?
#End Region

#Region "Parameters Properties"
	''' <summary>
	''' Built anew on every read, so each command gets its own SqlParameter objects.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
			Helpers.ParameterHelper.CreateParameter("TaxEmployerID", SqlDbType.Int, ParameterDirection.Input, TaxEmployerID),
			Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
			}
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim linqParams As New List(Of SqlParameter)
			linqParams.AddRange(SQLParameters)
			Return linqParams
		End Get
	End Property


#End Region

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(TaxEmployerID As Integer?, TaxReturnID As Integer?)
		MyBase.New()
		'Cache Item Parameters
		Me.TaxEmployerID = TaxEmployerID
		Me.TaxReturnID = TaxReturnID
	End Sub

	'Apply Linq filtering to a MasterData derived from Casche
	Public Function ApplyLinq(TaxEmployerID As Integer?, TaxReturnID As Integer?, WebUID As Integer?) As CacheItem

		'create clone of cachitem and then filter the rows accordingly

		Dim FilteredMethodInstance As New CacheItem(Me.TaxEmployerID, Me.TaxReturnID)
		'populate the parameters with values for the LINQ and FILTERING 
		FilteredMethodInstance.TaxEmployerID = TaxEmployerID
		' The clone takes this call's keys, not the cached ones, so a broadly keyed cached item is
		' narrowed to the requested employer and return.
		FilteredMethodInstance.TaxReturnID = TaxReturnID

		'populate the base class
		FilteredMethodInstance.CacheItemID = CacheItemID
		' The clone keeps the source CacheItemID and expiry, so CacheExists is true for its ID
		' while the source stays cached.
		FilteredMethodInstance.CacheExpiryMins = CacheExpiryMins
		FilteredMethodInstance.ExpiryDateTime = ExpiryDateTime
		FilteredMethodInstance.ProcName = ProcName
		FilteredMethodInstance.RootName = RootName
		FilteredMethodInstance.RootDisplayName = RootDisplayName
		FilteredMethodInstance.IsMaxRows = IsMaxRows

		'Get a list of rowsecurity for this user if it is supplied for user clients
		Dim userClientIDs As New List(Of Integer?)
		' Client IDs this user may see; with no WebUID the list stays empty and the client test
		' below is skipped.
		If WebUID IsNot Nothing Then
			userClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
		End If


		If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
			'Apply Linq
			'NOTE: To use any filter values or linq parameters they just have to be added to the filter with "AndAlso <TestValue = Value>"

			Dim linqResultRows As IEnumerable(Of DataRow)

			Try
				' A Nothing key passes every row. With WebUID, a row passes when its CLIENTID is
				' Nothing or in userClientIDs.
				linqResultRows = From row In MasterData.AsEnumerable()
								 Where (WebUID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse userClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) _
								 AndAlso (FilteredMethodInstance.TaxEmployerID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXEMPLOYERID) = FilteredMethodInstance.TaxEmployerID) _
								 AndAlso (FilteredMethodInstance.TaxReturnID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXRETURNID) = FilteredMethodInstance.TaxReturnID) _
												 Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxEmployer_SimpleList", ex)
			End Try


			'add the filtered rows to the new instance
			If (linqResultRows IsNot Nothing) AndAlso (linqResultRows.Count > 0) Then
				' CopyToDataTable throws on an empty sequence, hence the count check; an empty
				' result gets Clone, which keeps the columns with no rows.
				FilteredMethodInstance.MasterData = linqResultRows.CopyToDataTable()
			Else
				FilteredMethodInstance.MasterData = MasterData.Clone()
			End If
		Else
			FilteredMethodInstance.MasterData = MasterData.Copy()
		End If

		Return FilteredMethodInstance
	End Function


End Class
End Namespace
