' Adds four question-and-answer blocks to the data submission report, one per method, all built
' the same way. Each method first fetches the question-screen record for _taxReturnID and a fixed
' screen ID, and leaves out the whole block, heading included, when that result is empty.
' Otherwise it writes a shaded heading and loads the return's single data row. For each answer
' column that holds a value, it adds a caption followed by the looked-up answer name; if no column
' has a value, it writes "No answers provided" instead. Every block ends with a spacer, and any
' failed lookup throws CacheItemException.
Imports System.Drawing

Imports RalnoRo.Reporting.Rendering

Imports RalnoRo.Reporting.Sections

Imports RalnoRo.Reporting.Interfaces

Imports TELRAREL.Common.DAL.Silos

Imports TELRAREL.Common.DAL.Framework

Imports TELRAREL.Common.Helpers

Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report

	Implements IReport

	Private Sub TaxReturn_USPartnership()

		' The screen record acts only as a gate: its rows are never read, only whether the lookup
		' succeeded and whether it came back empty.
		Dim queryCIQS As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 22)

		' A failed lookup is an error, but an empty successful result is normal and simply skips
		' this block.
		If Not queryCIQS.Success Then Throw New CacheItemException(queryCIQS)

		If Not queryCIQS.IsEmpty Then

			' The heading is added before the data row is loaded, so a later exception leaves the
			' heading already in _report.
			_report.AddTextSection("US Partnership, Company or Trust", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False)

			Dim query As CacheItem = RENNONOR.DataLayer.TaxReturn_USPartnership.Get(_taxReturnID)

			If Not query.Success Then Throw New CacheItemException(query)
			' Exactly one row is required; zero or several rows throw, with the exception built
			' using the extra True argument.
			If Not query.IsSingleRow Then Throw New CacheItemException(query, True)

			Dim row As DataRow = query.Data.Rows(0)

			' Set by each answer branch that runs, and read at the end to decide whether the
			' placeholder line is written.
			Dim hasAnswers As Boolean = False

			' A null answer ID means nothing is shown for this question. For example, if this is
			' null but the availability type ID has a value, only the second caption and answer
			' pair appears.
			If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPYNANSWERID).HasValue Then

				Dim rstb As New NonBreakingTextSection(_report.PageType)

				hasAnswers = True

				' The caption is resolved with the report's client, return type, year, spouse flag
				' and workflow type, so its wording follows this return's context.
				rstb.AddParagraph(
					CaptionHelper.GetScreenControlCaption(
						36808,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID
					),
					False
				)

				' Turns the stored answer ID into its display name; an ID that matches no single
				' answer row throws rather than printing a blank.
				Dim queryYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPYNANSWERID))

				If Not queryYNAnswer.Success Then Throw New CacheItemException(queryYNAnswer)
				If Not queryYNAnswer.IsSingleRow Then Throw New CacheItemException(queryYNAnswer, True)

				rstb.AddParagraph(queryYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				' The caption and answer are built in one NonBreakingTextSection and added to
				' _report as a single section.
				_report.AddSection(rstb)

			End If

			' Checked independently of the answer above, so either, both or neither pair may
			' appear.
			If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID).HasValue Then

				Dim rstb As New NonBreakingTextSection(_report.PageType)

				hasAnswers = True

				rstb.AddParagraph(
					CaptionHelper.GetScreenControlCaption(
						47407,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID
					),
					False
				)

				' Resolves the availability type ID to its name, with the same success and
				' single-row checks as the answer lookup.
				Dim queryScheduleK1AvailabilityType As CacheItem = RENNONOR.DataLayer.ScheduleK1AvailabilityType.Get(row.Field(Of Integer?)(DAL.Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID))

				If Not queryScheduleK1AvailabilityType.Success Then Throw New CacheItemException(queryScheduleK1AvailabilityType)
				If Not queryScheduleK1AvailabilityType.IsSingleRow Then Throw New CacheItemException(queryScheduleK1AvailabilityType, True)

				rstb.AddParagraph(queryScheduleK1AvailabilityType.Data.Rows(0).Field(Of String)(ScheduleK1AvailabilityType.Fields.AVAILABILITYTYPENAME), True)

				_report.AddSection(rstb)

			End If

			' Reached with hasAnswers still False only when both columns were null, so the heading
			' is not left with nothing under it.
			If Not hasAnswers Then _report.AddTextSection("No answers provided")

			' The spacer is added whether or not answers were found, separating this block from
			' the next one.
			_report.AddVerticalSpacerSection(1, , False)

		End If

	End Sub

	Private Sub TaxReturn_USUnemploymentBenefit()

		' Same gate as the partnership block with a different screen ID; this block has only one
		' answer column.
		Dim queryCIQS As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 113)

		If Not queryCIQS.Success Then Throw New CacheItemException(queryCIQS)

		If Not queryCIQS.IsEmpty Then

			_report.AddTextSection("US Unemployment Benefits", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False)

			Dim query As CacheItem = RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.Get(_taxReturnID)

			If Not query.Success Then Throw New CacheItemException(query)
			' A missing or duplicated benefit row for a return that has the screen record is
			' treated as an error, not as "no answers".
			If Not query.IsSingleRow Then Throw New CacheItemException(query, True)

			Dim row As DataRow = query.Data.Rows(0)

			Dim hasAnswers As Boolean = False

			If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USUnemploymentBenefit.Fields.USUNEMPLOYMENTBENEFITYNANSWERID).HasValue Then

				Dim rstb As New NonBreakingTextSection(_report.PageType)

				hasAnswers = True

				rstb.AddParagraph(
					CaptionHelper.GetScreenControlCaption(
						46209,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID
					),
					False
				)

				Dim queryYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USUnemploymentBenefit.Fields.USUNEMPLOYMENTBENEFITYNANSWERID))

				If Not queryYNAnswer.Success Then Throw New CacheItemException(queryYNAnswer)
				If Not queryYNAnswer.IsSingleRow Then Throw New CacheItemException(queryYNAnswer, True)

				rstb.AddParagraph(queryYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				_report.AddSection(rstb)

			End If

			' With a single answer column, this line appears exactly when that column is null.
			If Not hasAnswers Then _report.AddTextSection("No answers provided")

			_report.AddVerticalSpacerSection(1, , False)

		End If

	End Sub

	Private Sub TaxReturn_USGovtPayment()

		' Gated like the other blocks; an empty screen result adds nothing at all, not even the
		' spacer.
		Dim queryCIQS As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 108)

		If Not queryCIQS.Success Then Throw New CacheItemException(queryCIQS)

		If Not queryCIQS.IsEmpty Then

			_report.AddTextSection("US Government Payments", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False)

			Dim query As CacheItem = RENNONOR.DataLayer.TaxReturn_USGovtPayment.Get(_taxReturnID)

			If Not query.Success Then Throw New CacheItemException(query)
			If Not query.IsSingleRow Then Throw New CacheItemException(query, True)

			Dim row As DataRow = query.Data.Rows(0)

			Dim hasAnswers As Boolean = False

			' The answer name is looked up only when the ID is present, so a null ID never reaches
			' YNAnswer.Get.
			If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USGovtPayment.Fields.USGOVTPAYMENTYNANSWERID).HasValue Then

				Dim rstb As New NonBreakingTextSection(_report.PageType)

				hasAnswers = True

				rstb.AddParagraph(
					CaptionHelper.GetScreenControlCaption(
						46252,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID
					),
					False
				)

				Dim queryYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USGovtPayment.Fields.USGOVTPAYMENTYNANSWERID))

				If Not queryYNAnswer.Success Then Throw New CacheItemException(queryYNAnswer)
				If Not queryYNAnswer.IsSingleRow Then Throw New CacheItemException(queryYNAnswer, True)

				rstb.AddParagraph(queryYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				_report.AddSection(rstb)

			End If

			' Written in place of the caption and answer pair when the payment answer ID is null.
			If Not hasAnswers Then _report.AddTextSection("No answers provided")

			_report.AddVerticalSpacerSection(1, , False)

		End If

	End Sub

	Private Sub TaxReturn_NonUSUnemploymentBenefit()

		' The heading below reads "Non-US Payments or Benefits", even though the data comes from
		' the unemployment-benefit row.
		Dim queryCIQS As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 110)

		If Not queryCIQS.Success Then Throw New CacheItemException(queryCIQS)

		If Not queryCIQS.IsEmpty Then

			_report.AddTextSection("Non-US Payments or Benefits", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False)

			Dim query As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.Get(_taxReturnID)

			If Not query.Success Then Throw New CacheItemException(query)
			If Not query.IsSingleRow Then Throw New CacheItemException(query, True)

			Dim row As DataRow = query.Data.Rows(0)

			Dim hasAnswers As Boolean = False

			' Follows the same single-answer pattern as the US unemployment block, using this
			' table's answer column.
			If row.Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.NONUSUNEMPLOYMENTBENEFITYNANSWERID).HasValue Then

				Dim rstb As New NonBreakingTextSection(_report.PageType)

				hasAnswers = True

				rstb.AddParagraph(
					CaptionHelper.GetScreenControlCaption(
						46191,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID
					),
					False
				)

				Dim queryYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.Fields.NONUSUNEMPLOYMENTBENEFITYNANSWERID))

				If Not queryYNAnswer.Success Then Throw New CacheItemException(queryYNAnswer)
				If Not queryYNAnswer.IsSingleRow Then Throw New CacheItemException(queryYNAnswer, True)

				rstb.AddParagraph(queryYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				_report.AddSection(rstb)

			End If

			If Not hasAnswers Then _report.AddTextSection("No answers provided")

			' Ends the block with the same spacer as the other three, so consecutive blocks are
			' spaced the same.
			_report.AddVerticalSpacerSection(1, , False)

		End If

	End Sub

End Class
End Namespace
