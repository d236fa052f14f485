' Builds two optional blocks of a tax return's data-submission report: child care expense details
' and US educational expenses. Each method first runs the question-screen query for the return
' with a fixed screen number and adds nothing at all when that query comes back empty. Every data
' lookup returns a CacheItem. A failed lookup, or a single-record lookup that does not return
' exactly one row, throws CacheItemException, which stops the report build instead of printing
' partial data. Captions come from CaptionHelper, keyed by the client, return type, tax year,
' spouse flag and workflow fields on this Report instance. Values are appended to Me._report in
' the order the calls are made.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
	Implements IReport

#Region " Private Declarations "

#End Region

#Region " Build Utility Methods "

	''' ----------------------------------------------------------------------------------------------------
	''' <summary>
	''' TAX RETURN: Dependent Expense Detail - skipped if none
	''' </summary>
	''' ----------------------------------------------------------------------------------------------------
	Private Sub TaxReturn_DependentExpenseGrid()
		' The question-screen rows for id 14 act only as a gate: when there are none, even the
		' section header below is skipped.
		Dim resItems As CacheItem = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, Me._taxReturnID, 14, Nothing)
		If Not resItems.Success Then Throw New CacheItemException(resItems, False, False)

		If Not resItems.IsEmpty Then	' § there are records to display
			' The simple list supplies only expense ids; each expense's full record is fetched one
			' at a time inside the loop.
			Dim resExpenses As CacheItem = DataLayer.TaxDependentExpense_SimpleList.Get(Me._taxReturnID, Nothing)
			If Not resExpenses.Success Then Throw New CacheItemException(resExpenses, False, False)

			' add a section header
			Me._report.AddTextSection("Child Care Expense Details", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0#, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Small)

			' add the expenses
			For Each dr As DataRow In resExpenses.Data.Rows
				' A row with a null id produces nothing: no fields, no blue note, no spacer and no
				' divider.
				Dim expenseId As Integer? = dr.Field(Of Integer?)(Silos.TaxDependentExpense_SimpleList.Fields.TAXDEPENDENTEXPENSEID)
				If expenseId.HasValue Then
					Dim resItem As CacheItem = DataLayer.TaxDependentExpense.Get(expenseId, Nothing)
					If Not resItem.Success Then Throw New CacheItemException(resItem, False, False)
					' Every Rows(0) read below depends on this check, so a missing or duplicated
					' expense record throws instead of showing the wrong row.
					If Not resItem.IsSingleRow Then Throw New CacheItemException(resItem, True, False)

					' The provider block appears only when the expense is linked to a provider.
					' The lookup below reads the same column again rather than reusing this
					' variable.
					Dim idDependentCareProvider As Integer? = resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTPROVIDERID)
					If idDependentCareProvider.HasValue Then
						' The caption paragraph and the value paragraph share one
						' NonBreakingTextSection, so they are added to the report as a single
						' section.
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(50065, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

						Dim resItem2 As CacheItem = DataLayer.TaxDependentProvider.Get(resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTPROVIDERID), Nothing)
						If Not resItem2.Success Then Throw New CacheItemException(resItem2, False, False)
						If Not resItem2.IsSingleRow Then Throw New CacheItemException(resItem2, True, False)
						item.AddParagraph(resItem2.Data.Rows(0).Field(Of String)(Silos.TaxDependentProvider.Fields.TAXDEPENDENTPROVIDERFULLNAME), True, Nothing, Nothing, False, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If

					' This uses the same pattern as the provider block: the dependent's full name
					' is shown only when a dependent id is set.
					Dim idDependent As Integer? = resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTID)
					If idDependent.HasValue Then
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(37172, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

						Dim resItem2 As CacheItem = DataLayer.TaxDependent.Get(resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.TAXDEPENDENTID), Nothing)
						If Not resItem2.Success Then Throw New CacheItemException(resItem2, False, False)
						If Not resItem2.IsSingleRow Then Throw New CacheItemException(resItem2, True, False)
						item.AddParagraph(resItem2.Data.Rows(0).Field(Of String)(Silos.TaxDependent.Fields.DEPENDENTFULLNAME), True, Nothing, Nothing, False, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If

					' The currency id is resolved through the Currency lookup, and the report
					' shows its currency code rather than the id.
					Dim idCurrency As Integer? = resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.CURRENCYID)
					If idCurrency.HasValue Then
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(37165, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

						Dim resItem2 As CacheItem = DataLayer.Currency.Get(resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxDependentExpense.Fields.CURRENCYID), False, False, Nothing)
						If Not resItem2.Success Then Throw New CacheItemException(resItem2, False, False)
						If Not resItem2.IsSingleRow Then Throw New CacheItemException(resItem2, True, False)
						item.AddParagraph(resItem2.Data.Rows(0).Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), True, Nothing, Nothing, False, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If

					' The amount is passed as text along with the pattern {0:###,0.00}. Under that
					' pattern a numeric 1234.5 formats as 1,234.50 and 0.5 as 0.50. CStr applies
					' the current culture.
					If resItem.Data.Rows(0).Field(Of Decimal?)(Silos.TaxDependentExpense.Fields.EXPENSEAMT).HasValue Then
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(37166, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
						item.AddParagraph(CStr(resItem.Data.Rows(0).Field(Of Decimal?)(Silos.TaxDependentExpense.Fields.EXPENSEAMT).Value), True, Nothing, "{0:###,0.00}", True, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If
					' The exchange-rate block is skipped only for a null value, so an empty string
					' still prints a caption with a blank value. This block and the USD block are
					' drawn in blue to match the conversion note below.
					If Not resItem.Data.Rows(0).Field(Of String)(Silos.TaxDependentExpense.Fields.EXCHANGERATETEXT) Is Nothing Then
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(47450, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
						item.AddParagraph(resItem.Data.Rows(0).Field(Of String)(Silos.TaxDependentExpense.Fields.EXCHANGERATETEXT), True, Color.Blue, Nothing, False, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If
					' The USD amount uses the same number pattern as the original amount and is
					' shown only when it is not null.
					If resItem.Data.Rows(0).Field(Of Decimal?)(Silos.TaxDependentExpense.Fields.USDEXPENSEAMT).HasValue Then
						Dim item As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
						item.AddParagraph(CaptionHelper.GetScreenControlCaption(47451, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
						item.AddParagraph(CStr(resItem.Data.Rows(0).Field(Of Decimal?)(Silos.TaxDependentExpense.Fields.USDEXPENSEAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)

						Me._report.AddSection(item, SpacerType.Small)
					End If

					' this is a note on the end of the Exchange Rate table
					Me._report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Color.Blue, Nothing, False, False, False, 0, Nothing, SpacerType.Small)

					' add a little padding
					Me._report.AddVerticalSpacerSection(1, Nothing, False)

					' § is there an next after this one?
					If GeneralHelpers.IsNotLast(dr) Then
						' A horizontal divider separates consecutive expenses. It is omitted after
						' the row that GeneralHelpers.IsNotLast reports as last, while the blue
						' note and the spacer are still added for every expense that has an id.
						Me._report.AddVerticalLineSection()
					End If
				End If

			Next
		End If
	End Sub

	''' ----------------------------------------------------------------------------------------------------
	''' <summary>
	''' TAX RETURN: Education Expense (USA) - skipped if the question screen has no rows for the return
	''' </summary>
	''' ----------------------------------------------------------------------------------------------------
	Private Sub TaxReturn_EducationExpense()
		' The same gating applies with question-screen id 109. The header below is added before
		' the education data is fetched, so a failed lookup after it still aborts the whole build.
		Dim resItems As CacheItem = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, Me._taxReturnID, 109, Nothing)
		If Not resItems.Success Then Throw New CacheItemException(resItems, False, False)

		If Not resItems.IsEmpty Then
			Me._report.AddTextSection("US Educational Expenses", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0#, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Small)
			Dim resItem As CacheItem = DataLayer.TaxReturn_EducationExpense.Get(Me._taxReturnID, Nothing)
			If Not resItem.Success Then Throw New CacheItemException(resItem, False, False)
			' Exactly one education-expense row must exist whenever the gate passes; zero rows or
			' several rows throw.
			If Not resItem.IsSingleRow Then Throw New CacheItemException(resItem, True, False)

			' hasData starts as False, the Boolean default, and turns True only when a yes/no
			' answer id is stored.
			Dim hasData As Boolean
			If resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_EducationExpense.Fields.EDUCATIONEXPENSEYNANSWERID).HasValue Then

				Dim item = New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

				hasData = True
				item.AddParagraph(CaptionHelper.GetScreenControlCaption(47292, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

				' The stored answer id is resolved to its display name through the YNAnswer
				' lookup, which must also return a single row.
				Dim resItem2 As CacheItem = DataLayer.YNAnswer.Get(False, resItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_EducationExpense.Fields.EDUCATIONEXPENSEYNANSWERID), False, Nothing)
				If Not resItem2.Success Then Throw New CacheItemException(resItem2, False, False)
				If Not resItem2.IsSingleRow Then Throw New CacheItemException(resItem2, True, False)
				item.AddParagraph(resItem2.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				Me._report.AddSection(item, SpacerType.Small)

			End If

			' This view-cell caption is added whether or not an answer exists, so it always
			' follows the optional answer block.
			Me._report.AddTextSection(CaptionHelper.GetViewCellCaption(45085, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10.0#, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Small)

			' The fallback text appears only when the answer id was null. The spacer then closes
			' the education block in both cases.
			If Not hasData Then Me._report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Small)
			Me._report.AddVerticalSpacerSection(1, Nothing, False)
		End If
	End Sub
#End Region

End Class
End Namespace
