Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependentExpense

''' <summary>
''' One cached TaxDependentExpense result set, with TaxDependentExpenseID as its criteria.
''' </summary>
Public Class CacheItem
	Inherits DAL.Framework.CacheItem


#Region " Cache Parameters "

	''' <summary>
	''' Contains all parameters defined in the cache project i.e. have been defined during auto-generation and
	''' should not be manually changed.
	''' </summary>
	Public Property TaxDependentExpenseID As Integer?


	''' <summary>
	''' List of Sql Parameters to be used on the call to the Db.  Mapped directly from the cache object.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim l = New List(Of SqlClient.SqlParameter)
			' The parameter name must match the stored procedure's parameter, because the value is
			' passed to the call as it stands.
			l.Add(Helpers.ParameterHelper.CreateParameter("TaxDependentExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxDependentExpenseID))
			Return l
		End Get
	End Property


	''' <summary>
	''' List of Linq Parameters to be used on the call to the manually updated portion.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim l As New List(Of SqlClient.SqlParameter)
			' Currently identical to SQLParameters. Each call builds new parameter objects.
			l.AddRange(SQLParameters)
			Return l
		End Get
	End Property

#End Region


#Region " Constructors "
	''' <summary>
	''' Creates a new instance and defines all specified cache parameters.
	''' </summary>
	Public Sub New()
	End Sub


	''' <summary>
	''' Creates a new instance setting the specified setting all specified cache parameters.
	''' </summary>
	''' <param name="TaxDependentExpenseID">Defines criteria to filter on when getting / reading the return object.  Part of the cache criteria matching process.</param>
	Public Sub New(ByVal TaxDependentExpenseID As Integer?)

		Me.TaxDependentExpenseID = TaxDependentExpenseID
	End Sub

#End Region


	''' <summary>
	''' Customisable syntax to filter the cached data whether restricted by query parameters or row level security 
	''' (or any other logic) and returns a filtered cache object.
	''' </summary>
	''' <param name="WebUID">Identifier of the current user used to match to row level security settings.</param>
	''' <returns>Filtered TaxDependentExpense cache object.</returns>
	''' <remarks>This function is the 'hand-coded' or 'customised' portion of the auto-generation mechanism that should be used to filter down the cached 
	''' object before being returned to the calling function.</remarks>
	Public Function ApplyLinq(WebUID As Integer?) As TaxDependentExpense.CacheItem

		' Begin YOUR CODE HERE:  Perform any Linq required to filter the data before returning.

		' Recreate a non-filtered cache item object, set any criteria matching then filter next:
		Dim ci = New CacheItem(Me.TaxDependentExpenseID)
		' Copies the fill metadata so the filtered item reports the same identity, expiry and
		' max-rows state as the cached source.
		ci.CacheItemID = Me.CacheItemID
		ci.CacheExpiryMins = Me.CacheExpiryMins
		ci.ExpiryDateTime = Me.ExpiryDateTime
		ci.ProcName = Me.ProcName
		ci.RootName = Me.RootName
		ci.RootDisplayName = Me.RootDisplayName
		ci.IsMaxRows = Me.IsMaxRows

		' Apply row level security settings on the data now that it has been returned.
		Dim lClientIDs = New List(Of Integer?)
		' With no WebUID, no client list is fetched and every row is returned.
		If WebUID.HasValue = True Then
			' Fetch the user client ids from the cached table:
			lClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
		End If

		If WebUID.HasValue = True Then
			' Keep the rows whose client is in the web user's RowSecurity client list
			Dim rows As IEnumerable(Of DataRow)
			Try
				' Rows with a null CLIENTID are kept for every user. Rows whose CLIENTID is not in
				' the user's list are dropped.
				rows = (From row In MasterData
						Where (If(WebUID.HasValue = True, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, lClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True))
						Select row)

			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxDependentExpense", ex)
			End Try

			' CopyToDataTable cannot build a table from an empty sequence, so an empty result
			' falls back to Clone, which keeps the schema but has no rows.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				ci.MasterData = rows.CopyToDataTable()
			Else
				ci.MasterData = MasterData.Clone
			End If

		Else
			' Copy gives the caller its own table, so changes made by the caller do not alter the
			' cached MasterData.
			ci.MasterData = MasterData.Copy
		End If


		Return ci
		' End YOUR CODE HERE:

	End Function


End Class

End Namespace
