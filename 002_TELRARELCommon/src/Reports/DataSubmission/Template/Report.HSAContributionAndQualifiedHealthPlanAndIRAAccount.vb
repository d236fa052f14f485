' Renders three blocks of a data-submission report for the current tax return: HSA contributions,
' US qualified health plan and IRA contributions. Each method first looks up a question screen for
' the return and skips its block entirely when that lookup is empty. Otherwise it writes a gray
' heading, loads the single answer row, and adds one non-breaking section for each field that
' holds a value. Each section pairs a caption with the answer's display text. Lookup failures and
' row counts other than one raise CacheItemException. The methods share the partial class's
' _report and the return context fields passed to every caption lookup.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Drawing

Namespace Reports.DataSubmission.Template

	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport


		''' <summary>
		''' Builds the HSA block from the return's single HSA contribution row: a yes/no answer, an
		''' amount and a coverage type, each shown only when that column is not null.
		''' </summary>
		Private Sub TaxReturn_HSAContribution()
			Dim questionScreenItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 115, Nothing)
			' A failed lookup throws, while an empty result returns before the heading is written,
			' so the report gets nothing from this method.
			If Not questionScreenItem.Success Then Throw New CacheItemException(questionScreenItem, False, False)
			If questionScreenItem.IsEmpty Then Return

			_report.AddTextSection("Health Savings Account Contributions", Nothing, , , True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing)

			Dim hsaContributionItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.Get(_taxReturnID, Nothing)
			If Not hsaContributionItem.Success Then Throw New CacheItemException(hsaContributionItem, False, False)
			' Exactly one row is required; zero or several rows throw with the second flag True,
			' unlike the failure throw above, which passes False.
			If Not hsaContributionItem.IsSingleRow Then Throw New CacheItemException(hsaContributionItem, True, False)
			Dim taxReturn_HSAContributionsRow = hsaContributionItem.Data.Rows(0)

			Dim sector As New NonBreakingTextSection(_report.PageType)
			' Stays False unless at least one of the three columns has a value, which decides
			' whether the "No answers provided" line appears.
			Dim populatedValue As Boolean
			If taxReturn_HSAContributionsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONYNANSWERID).HasValue Then
				' The caption paragraph goes first and the answer paragraph follows it; the answer
				' is added with the second argument True and the caption with False.
				sector.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46268, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
				' The stored ID is turned into display text through the YNAnswer lookup, which
				' must also return exactly one row.
				Dim ynAnswerItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_HSAContributionsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONYNANSWERID), False, Nothing)
				If Not ynAnswerItem.Success Then Throw New CacheItemException(ynAnswerItem, False, False)
				If Not ynAnswerItem.IsSingleRow Then Throw New CacheItemException(ynAnswerItem, True, False)
				sector.AddParagraph(ynAnswerItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
				populatedValue = True
				' The section is added only inside the If, so a null answer leaves no empty
				' section in the report.
				_report.AddSection(sector)
			End If

			If taxReturn_HSAContributionsRow.Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONAMT).HasValue Then
				' Each answered column gets its own new non-breaking section, so the caption and
				' value of one question are kept together apart from the others.
				sector = New NonBreakingTextSection(_report.PageType)
				populatedValue = True
				sector.AddParagraph(CaptionHelper.GetScreenControlCaption(46267, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
				' Only HasValue is checked, so a zero amount is still printed. The format pattern
				' ###,0.00 shows thousands separators and two decimals, for example 1234.5 as
				' 1,234.50.
				sector.AddParagraph(CStr(taxReturn_HSAContributionsRow.Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACONTRIBUTIONAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
				_report.AddSection(sector)
			End If

			If taxReturn_HSAContributionsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACOVERAGETYPEID).HasValue Then

				sector = New NonBreakingTextSection(_report.PageType)
				populatedValue = True
				sector.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46269, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
				' The coverage type ID is resolved to its name, with the same success and
				' single-row checks as the yes/no lookup.
				Dim coverageTypeItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.HSACoverageType.Get(taxReturn_HSAContributionsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.Fields.HSACOVERAGETYPEID), Nothing)
				If Not coverageTypeItem.Success Then Throw New CacheItemException(coverageTypeItem, False, False)
				If Not coverageTypeItem.IsSingleRow Then Throw New CacheItemException(coverageTypeItem, True, False)
				sector.AddParagraph(coverageTypeItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.HSACoverageType.Fields.HSACOVERAGETYPENAME), True, Nothing, Nothing, False, False)
				_report.AddSection(sector)

			End If

			' The heading has already been written, so a screen with no answered fields still
			' shows the heading followed by this line.
			If Not populatedValue Then _report.AddTextSection("No answers provided")

			' A spacer closes every rendered block, including one with no answers.
			_report.AddVerticalSpacerSection(1, Nothing, False)

		End Sub


		''' <summary>
		''' Same pattern as the HSA block, for two yes/no columns on the qualified health plan row,
		''' each resolved through YNAnswer.
		''' </summary>
		Private Sub TaxReturn_QualifiedHealthPlan()
			Dim questionScreenItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 205, Nothing)
			If Not questionScreenItem.Success Then Throw New CacheItemException(questionScreenItem, False, False)
			If questionScreenItem.IsEmpty Then Return
			_report.AddTextSection("US Qualified Health Plan", Nothing, , , True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing)
			Dim qualifiedHealthPlanItem = RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.Get(_taxReturnID, Nothing)
			If Not qualifiedHealthPlanItem.Success Then Throw New CacheItemException(qualifiedHealthPlanItem, False, False)
			If Not qualifiedHealthPlanItem.IsSingleRow Then Throw New CacheItemException(qualifiedHealthPlanItem, True, False)
			Dim taxReturn_QualifiedHealthPlanRow = qualifiedHealthPlanItem.Data.Rows(0)
			Dim sector As New NonBreakingTextSection(_report.PageType)
			Dim populatedValue As Boolean
			' With this column null, the first sector is never used and populatedValue depends
			' only on the advance-payment column.
			If taxReturn_QualifiedHealthPlanRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANYNANSWERID).HasValue Then
				sector.AddParagraph(CaptionHelper.GetScreenControlCaption(61679, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
				Dim ynAnswerItem = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_QualifiedHealthPlanRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANYNANSWERID), False, Nothing)
				If Not ynAnswerItem.Success Then Throw New CacheItemException(ynAnswerItem, False, False)
				If Not ynAnswerItem.IsSingleRow Then Throw New CacheItemException(ynAnswerItem, True, False)
				sector.AddParagraph(ynAnswerItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
				populatedValue = True
				_report.AddSection(sector)
			End If
			' The advance-payment answer is handled like the first one but in its own section, so
			' either can appear without the other.
			If taxReturn_QualifiedHealthPlanRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID).HasValue Then
				sector = New NonBreakingTextSection(_report.PageType)
				populatedValue = True
				sector.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(61678, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
				Dim advancePaymentItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_QualifiedHealthPlanRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.Fields.QUALIFIEDHEALTHPLANADVANCEPAYMENTYNANSWERID), False, Nothing)
				If Not advancePaymentItem.Success Then Throw New CacheItemException(advancePaymentItem, False, False)
				If Not advancePaymentItem.IsSingleRow Then Throw New CacheItemException(advancePaymentItem, True, False)
				sector.AddParagraph(advancePaymentItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
				_report.AddSection(sector)

			End If
			' Shown only when both yes/no columns are null.
			If Not populatedValue Then _report.AddTextSection("No answers provided")
			_report.AddVerticalSpacerSection(1, Nothing, False)

		End Sub


		''' <summary>
		''' Uses a nested If instead of an early return; an empty screen lookup still produces no
		''' output at all.
		''' </summary>
		Private Sub TaxReturn_IRAAccount()
			Dim questionScreenItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 46, Nothing)
			If Not questionScreenItem.Success Then Throw New CacheItemException(questionScreenItem, False, False)
			If Not questionScreenItem.IsEmpty Then
				_report.AddTextSection("IRA Contributions", Nothing, , , True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing)
				Dim iraAccountItem = RENNONOR.DataLayer.TaxReturn_IRAAccount.Get(_taxReturnID, Nothing)
				If Not iraAccountItem.Success Then Throw New CacheItemException(iraAccountItem, False, False)
				If Not iraAccountItem.IsSingleRow Then Throw New CacheItemException(iraAccountItem, True, False)
				Dim taxReturn_IRAAccountsRow = iraAccountItem.Data.Rows(0)
				Dim sector As New NonBreakingTextSection(_report.PageType)
				Dim populatedValue As Boolean
				' Only one column is checked here, so populatedValue simply records whether the
				' IRA yes/no answer is set.
				If taxReturn_IRAAccountsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount.Fields.IRAACCOUNTYNANSWERID).HasValue Then
					sector.AddParagraph(CaptionHelper.GetScreenControlCaption(36868, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
					Dim ynAnswerItem = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_IRAAccountsRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount.Fields.IRAACCOUNTYNANSWERID), False, Nothing)
					If Not ynAnswerItem.Success Then Throw New CacheItemException(ynAnswerItem, False, False)
					If Not ynAnswerItem.IsSingleRow Then Throw New CacheItemException(ynAnswerItem, True, False)
					sector.AddParagraph(ynAnswerItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					populatedValue = True
					_report.AddSection(sector)
				End If
				' This view-cell caption is added whenever the screen exists, whether or not the
				' answer was set. It is placed after the answer section and before any "No answers
				' provided" line. Its styling arguments differ from the heading's, with no colors
				' passed and the tenth argument True.
				_report.AddTextSection(CaptionHelper.GetViewCellCaption(34158, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, , , False, False, 10.0, Nothing, Nothing, True, False, False, 0, Nothing)
				If Not populatedValue Then _report.AddTextSection("No answers provided")
				' The spacer sits inside the If, so nothing is added when the screen lookup is
				' empty.
				_report.AddVerticalSpacerSection(1, Nothing, False)
			End If

		End Sub

	End Class

End Namespace
