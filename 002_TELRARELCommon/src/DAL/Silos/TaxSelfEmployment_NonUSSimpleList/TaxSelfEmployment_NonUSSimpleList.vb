' Filters a cached self-employment list table in memory. The Fields module holds the DataTable
' column names, and CacheItem carries four filter values, turns them into SQL input parameters,
' and through ApplyLinq builds a new CacheItem whose MasterData holds only the matching rows.
' ApplyLinq reads Me.MasterData, so the instance must already hold loaded data. Cache settings and
' procedure names are copied across unchanged.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmployment_NonUSSimpleList

	''' <summary>
	''' The filter below reads rows by these strings, using CLIENTID, TAXRETURNID,
	''' TAXSELFEMPLOYMENTID and the two flag columns, so those names must match columns of the
	''' loaded table.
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

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Property TaxReturnID As Int32?
		Public Property TaxSelfEmploymentID As Int32?
		Public Property Expense_IsYes As Boolean
		Public Property HasExpense_IsCarAndTruck As Boolean

		''' <summary>
		''' Builds a new list on every read, in the fixed order TaxReturnID, TaxSelfEmploymentID,
		''' Expense_IsYes, HasExpense_IsCarAndTruck, and passes null IDs to CreateParameter as they
		''' are.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim param As New List(Of SqlParameter)
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter("Expense_IsYes", SqlDbType.Bit, ParameterDirection.Input, Expense_IsYes))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter("HasExpense_IsCarAndTruck", SqlDbType.Bit, ParameterDirection.Input, HasExpense_IsCarAndTruck))
				Return param
			End Get
		End Property

		''' <summary>
		''' Returns a separate list holding the same four parameters that SQLParameters produces.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim param As New List(Of SqlParameter)
				param.AddRange(SQLParameters)
				Return param
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Int32?, TaxSelfEmploymentID As Int32?, Expense_IsYes As Boolean, HasExpense_IsCarAndTruck As Boolean)
			Me.TaxReturnID = TaxReturnID
			Me.TaxSelfEmploymentID = TaxSelfEmploymentID
			Me.Expense_IsYes = Expense_IsYes
			Me.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck
		End Sub

		''' <summary>
		''' Returns a new CacheItem built from the arguments and leaves Me and its MasterData
		''' unchanged.
		''' </summary>
		Public Function ApplyLinq( _
			ByVal TaxReturnID As Int32?,
			ByVal TaxSelfEmploymentID As Int32?,
			ByVal Expense_IsYes As Boolean,
			ByVal HasExpense_IsCarAndTruck As Boolean,
			ByVal WebUID As Int32? _
			) As CacheItem
			' The values taken from Me are replaced straight away by the arguments, so the result
			' always carries the filter values that were passed in.
			Dim filtered_CacheItem As New CacheItem(Me.TaxReturnID, Me.TaxSelfEmploymentID, Me.Expense_IsYes, Me.HasExpense_IsCarAndTruck)
			filtered_CacheItem.TaxReturnID = TaxReturnID
			filtered_CacheItem.TaxSelfEmploymentID = TaxSelfEmploymentID
			filtered_CacheItem.Expense_IsYes = Expense_IsYes
			filtered_CacheItem.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck

			filtered_CacheItem.CacheItemID = Me.CacheItemID
			filtered_CacheItem.CacheExpiryMins = Me.CacheExpiryMins
			filtered_CacheItem.ExpiryDateTime = Me.ExpiryDateTime

			filtered_CacheItem.ProcName = Me.ProcName
			filtered_CacheItem.RootName = Me.RootName
			filtered_CacheItem.RootDisplayName = Me.RootDisplayName
			filtered_CacheItem.IsMaxRows = Me.IsMaxRows
			'WEBUI row security
			Dim WebUserClientList As List(Of Int32?) = New List(Of Int32?)
			' The client IDs that the web user may see are gathered once here, before the query
			' runs, rather than once for each row.
			If WebUID.HasValue Then
				WebUserClientList = GeneralHelpers.DistinctValues(Of Int32?)(Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
				Dim results As IEnumerable(Of DataRow)
				Try
					' A null ID argument or a False flag adds no condition. For example,
					' Expense_IsYes False keeps rows with either value, while True keeps only rows
					' whose EXPENSE_ISYES is True. Rows with a null CLIENTID pass the row-security
					' check.
					Dim filtered = From row In Me.MasterData
					Where _
							If(WebUID.HasValue,
							   If(row.Field(Of Int32?)(Fields.CLIENTID) IsNot Nothing, WebUserClientList.Contains(row.Field(Of Int32?)(Fields.CLIENTID)), True),
							   True
							) AndAlso
							If(filtered_CacheItem.TaxReturnID IsNot Nothing,
								If(filtered_CacheItem.TaxReturnID Is Nothing, False, row.Field(Of Int32?)(Fields.TAXRETURNID) = filtered_CacheItem.TaxReturnID),
								True
							) AndAlso
							If(filtered_CacheItem.TaxSelfEmploymentID IsNot Nothing,
								If(filtered_CacheItem.TaxSelfEmploymentID Is Nothing, False, row.Field(Of Int32?)(Fields.TAXSELFEMPLOYMENTID) = filtered_CacheItem.TaxSelfEmploymentID),
								True
							) AndAlso
							If(filtered_CacheItem.Expense_IsYes, filtered_CacheItem.Expense_IsYes AndAlso row.Field(Of Boolean)(Fields.EXPENSE_ISYES), True) AndAlso
							If(filtered_CacheItem.HasExpense_IsCarAndTruck, filtered_CacheItem.HasExpense_IsCarAndTruck AndAlso row.Field(Of Boolean)(Fields.HASEXPENSE_ISCARANDTRUCK), True)

					results = (From row In filtered
							Select row)
					' ToList runs the deferred query here, inside the Try. Failures while reading
					' fields, such as a DBNull in a flag column read as Boolean, are then wrapped
					' by the exception below.
					results = results.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxSelfEmployment_NonUSSimpleList", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
				' gives a table with the same columns and no rows.
				If (results IsNot Nothing) AndAlso (results.Count > 0) Then
					filtered_CacheItem.MasterData = results.CopyToDataTable
				Else
					filtered_CacheItem.MasterData = Me.MasterData.Clone
				End If

			Else
				' Copy gives the result its own schema and rows, so later changes to it do not
				' reach the cached table.
				filtered_CacheItem.MasterData = Me.MasterData.Copy
			End If

			Return filtered_CacheItem

		End Function

	End Class

End Namespace
