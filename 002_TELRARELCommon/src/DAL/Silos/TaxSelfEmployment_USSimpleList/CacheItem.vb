Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework.ExtensionMethods
Imports TELRAREL.Common.DAL.Framework.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmployment_USSimpleList
''' <summary>
''' Holds one cached result set with its four filter values; ApplyLinq derives a filtered copy of
''' the cached rows and leaves this instance's MasterData as it was.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

#Region "CacheItem Variable Declarations ( allowing for dynamic filtering )"

	''' <summary>
	''' Nothing means no filter on tax return; a value keeps only rows whose TAXRETURNID equals it.
	''' </summary>
	Public Property TaxReturnID As Integer?
	Public Property TaxSelfEmploymentID As Integer?
	''' <summary>
	''' Each Boolean flag filters only when True; False matches every row, not just rows whose
	''' column is False.
	''' </summary>
	Public Property Expense_IsYes As Boolean
	Public Property HasExpense_IsCarAndTruck As Boolean

	#Region "SQL / LINQ Query Parameters"

	''' <summary>
	''' Builds a new list on every read, so a caller that edits the returned list does not affect
	''' later reads.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) _
				From {
			ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID),
			ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, Me.TaxSelfEmploymentID),
			ParameterHelper.CreateParameter("Expense_IsYes", SqlDbType.Bit, ParameterDirection.Input, Me.Expense_IsYes),
			ParameterHelper.CreateParameter("HasExpense_IsCarAndTruck", SqlDbType.Bit, ParameterDirection.Input, Me.HasExpense_IsCarAndTruck)
				}
		End Get
	End Property


	''' <summary>
	''' Returns a separate list holding the same four parameters as SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim LinqSearchParameters As New List(Of SqlParameter)
			LinqSearchParameters.AddRange(SQLParameters)
			Return LinqSearchParameters
		End Get
	End Property
	#End Region

#End Region

	Public Sub New()
	End Sub


	Public Sub New(TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?, Expense_IsYes As Boolean, HasExpense_IsCarAndTruck As Boolean)
		Me.TaxReturnID = TaxReturnID
		Me.TaxSelfEmploymentID = TaxSelfEmploymentID
		Me.Expense_IsYes = Expense_IsYes
		Me.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck
	End Sub


	''' <summary>
	''' Filter values come from the arguments, not from this instance; the values passed to the
	''' constructor below are overwritten straight away. The cache metadata is copied across so the
	''' result describes the same cache entry.
	''' </summary>
	Public Function ApplyLinq(
			TaxReturnID As Integer?,
			TaxSelfEmploymentID As Integer?,
			Expense_IsYes As Boolean,
			HasExpense_IsCarAndTruck As Boolean,
			WebUID As Integer?
	) As CacheItem
		Dim filteredItem As New CacheItem(Me.TaxReturnID, Me.TaxSelfEmploymentID, Me.Expense_IsYes, Me.HasExpense_IsCarAndTruck)
		filteredItem.TaxReturnID = TaxReturnID
		filteredItem.TaxSelfEmploymentID = TaxSelfEmploymentID
		filteredItem.Expense_IsYes = Expense_IsYes
		filteredItem.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck
		filteredItem.CacheItemID = CacheItemID
		filteredItem.CacheExpiryMins = CacheExpiryMins
		filteredItem.ExpiryDateTime = ExpiryDateTime
		filteredItem.ProcName = ProcName
		filteredItem.RootName = RootName
		filteredItem.RootDisplayName = RootDisplayName
		filteredItem.IsMaxRows = IsMaxRows
		' With a WebUID, the allowed client IDs are the distinct CLIENTID values returned by the
		' row security lookup; without one the list stays empty and is never consulted.
		Dim childClientIDs As New List(Of Integer?)
		If WebUID.HasValue Then
			childClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
		End If
		If WebUID.HasValue OrElse (Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0) Then
			'Linq search required to get search results (use the requested filter values)
			Dim masterList As IEnumerable(Of DataRow)
			Try
				masterList =
				(
					From row As DataRow In MasterData
					Where
							' A row with a null CLIENTID passes the security check even when a
							' WebUID is given. For example, with allowed clients {3, 5}, a row
							' with CLIENTID 4 is dropped, while rows with CLIENTID 5 or null are
							' kept. When an ID filter is set, a row whose matching column is null
							' drops out, because the nullable comparison yields Nothing.
							If(WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, childClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) _
						AndAlso If(
							filteredItem.TaxReturnID Is Nothing,
							True,
							row.Field(Of Integer?)(Fields.TAXRETURNID) = filteredItem.TaxReturnID
						) _
						AndAlso If(
							filteredItem.TaxSelfEmploymentID Is Nothing,
							True,
							row.Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID) = filteredItem.TaxSelfEmploymentID
						) _
						AndAlso If(
							filteredItem.Expense_IsYes = True,
							row.Field(Of Boolean)(Fields.EXPENSE_ISYES) = True,
							True
						) _
						AndAlso If(
							filteredItem.HasExpense_IsCarAndTruck = True,
							row.Field(Of Boolean)(Fields.HASEXPENSE_ISCARANDTRUCK) = True,
							True
						)
					Select row
				)
				' ToList runs the query inside the Try, so errors raised while reading rows are
				' wrapped here rather than surfacing later. One example is a null read through
				' Field(Of Boolean).
				masterList = masterList.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxSelfEmployment_USSimpleList", ex)
			End Try

			' Copy to a new DataTable
			If (Not masterList Is Nothing AndAlso masterList.Count > 0) Then
				' CopyToDataTable throws on an empty sequence, hence the count check. The fallback
				' Clone keeps the column schema but carries no rows.
				filteredItem.MasterData = masterList.CopyToDataTable()
			Else
				'Return a cloned empty data structure
				filteredItem.MasterData = MasterData.Clone()
			End If
		Else
			'Copy the complete dataset for manipulation, we want to leave the original untouched
			filteredItem.MasterData = MasterData.Copy()
		End If
		Return filteredItem
	End Function

End Class

''' <summary>
''' Column names read by ApplyLinq; they must match the MasterData column names, or Field throws.
''' </summary>
Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXSELFEMPLOYMENTFULLNAME As String = "TAXSELFEMPLOYMENTFULLNAME"
	Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
	Public EXPENSE_ISYES As String = "EXPENSE_ISYES"
	Public HASEXPENSE_ISCARANDTRUCK As String = "HASEXPENSE_ISCARANDTRUCK"
	Public CURRENCYID As String = "CURRENCYID"
	Public BUSINESSFULLNAME As String = "BUSINESSFULLNAME"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
