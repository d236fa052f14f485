' These private members of the partial Report class append question-and-answer parts of a
' data-submission report to the shared _report builder, in the order they are called. Each of the
' three topic methods first asks TaxReturn_QuestionScreen whether its menu section exists for
' _taxReturnID. Only then does it add a grey title, load the topic's single row, and render one
' bordered caption/answer block per non-null field, turning foreign-key IDs into display names
' through lookup tables. Captions come from CaptionHelper and use the shared fields _clientID,
' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID, so these must be set before
' any call. Any failed or wrongly sized fetch throws CacheItemException, which stops the rest of
' the report from being built.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Methods"

	''' <summary>
	''' Renders the non-US private pension topic: a yes/no answer and free-text notes, each shown
	''' only when stored, with a fallback line when neither is present.
	''' </summary>
	Private Sub TaxReturn_NonUSPrivatePension()

		' The screen lookup only decides whether the topic appears at all. A failed fetch throws,
		' while an empty result skips the whole topic, including the title and the "No answers
		' provided" line.
		Dim objTaxReturn_Section As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, TaxReturnID:=_taxReturnID, TaxReturnMenuSectionID:=50)
		If Not objTaxReturn_Section.Success Then
			Throw New CacheItemException(objTaxReturn_Section, False, False)
		End If

		If Not objTaxReturn_Section.IsEmpty Then

			_report.AddTextSection("Non-US Private Pension", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, isSectionTitle:=True, fontSize:=10, fontColour:=Drawing.Color.Black, backgroundColour:=Drawing.Color.LightGray, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)

			'create the strongly typed object for the row in the database (in datarow format for consumption by our templates)
			Dim objTaxReturn_NonUSPrivatePension As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.Get(_taxReturnID)
			If Not objTaxReturn_NonUSPrivatePension.Success Then
				Throw New CacheItemException(objTaxReturn_NonUSPrivatePension, False, False)
			End If
			' IsSingleRow must hold before Rows(0) is read below. A missing topic row or duplicate
			' rows both throw instead of rendering a partial or ambiguous answer.
			If Not objTaxReturn_NonUSPrivatePension.IsSingleRow Then
				Throw New CacheItemException(objTaxReturn_NonUSPrivatePension, True, False)
			End If

			' Starts as False and becomes True inside every block that renders an answer. It is
			' read only by the fallback check at the end.
			Dim bln_QuestionAnswered As Boolean
			' Field(Of Integer?) yields Nothing for a database null, so an unanswered yes/no
			' question adds no block at all rather than failing the lookup.
			If objTaxReturn_NonUSPrivatePension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONYNANSWERID) IsNot Nothing Then

				' The caption paragraph and the answer paragraph go into one bordered text
				' section, so they stay together as a single block in the output.
				Dim objText_NonUSPrivatePension As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_NonUSPrivatePension.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36894, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'get yes/no value from FK table
				Dim objYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, objTaxReturn_NonUSPrivatePension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONYNANSWERID), False)
				' The stored ID is resolved against the YNAnswer lookup table. An ID with no
				' matching row or several matching rows throws here, after the title has already
				' been added to _report.
				If Not objYNAnswer.Success Then
					Throw New CacheItemException(objYNAnswer, False, False)
				End If
				If Not objYNAnswer.IsSingleRow Then
					Throw New CacheItemException(objYNAnswer, True, False)
				End If

				'add the answer text to the report
				objText_NonUSPrivatePension.AddParagraph(objYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				' The block is added to the report only after both paragraphs are filled, so a
				' lookup failure above leaves no half-built answer block behind.
				_report.AddSection(objText_NonUSPrivatePension, SpacerType.NoBorder)

			End If

			' Only a null notes column is skipped. An empty string is not Nothing, so a saved but
			' blank note still renders its caption with an empty answer and counts as answered.
			If objTaxReturn_NonUSPrivatePension.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONNOTES) IsNot Nothing Then

				Dim objText_NonUSPrivatePensionNotes As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_NonUSPrivatePensionNotes.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36893, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'add the answer text to the report
				objText_NonUSPrivatePensionNotes.AddParagraph(objTaxReturn_NonUSPrivatePension.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONNOTES), True)

				_report.AddSection(objText_NonUSPrivatePensionNotes, SpacerType.NoBorder)

			End If

			' Example: a yes/no ID of null and notes of null leave the flag False, so the topic
			' prints its title followed by "No answers provided".
			If Not bln_QuestionAnswered Then
				_report.AddTextSection("No answers provided", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)
			End If

			' One blank line separates this topic from whatever section the caller adds next.
			_report.AddVerticalSpacerSection(linesOfSpace:=1)

		End If

	End Sub

	''' <summary>
	''' Renders the SIPP topic in the same way as the pension topic, using its own screen section,
	''' table and caption IDs.
	''' </summary>
	Private Sub TaxReturn_SIPP()

		Dim objTaxReturn_Section As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, TaxReturnID:=_taxReturnID, TaxReturnMenuSectionID:=48)
		If Not objTaxReturn_Section.Success Then
			Throw New CacheItemException(objTaxReturn_Section, False, False)
		End If

		If Not objTaxReturn_Section.IsEmpty Then

			_report.AddTextSection("SIPP", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, isSectionTitle:=True, fontSize:=10, fontColour:=Drawing.Color.Black, backgroundColour:=Drawing.Color.LightGray, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)

			'create the strongly typed object for the row in the database (in datarow format for consumption by our templates)
			Dim objTaxReturn_SIPP As CacheItem = RENNONOR.DataLayer.TaxReturn_SIPP.Get(_taxReturnID)
			If Not objTaxReturn_SIPP.Success Then
				Throw New CacheItemException(objTaxReturn_SIPP, False, False)
			End If
			' Requires exactly one SIPP row for the return, so that Rows(0) below refers to the
			' only answer set.
			If Not objTaxReturn_SIPP.IsSingleRow Then
				Throw New CacheItemException(objTaxReturn_SIPP, True, False)
			End If

			Dim bln_QuestionAnswered As Boolean
			' A null yes/no ID skips the block and leaves the flag untouched for the fallback
			' check.
			If objTaxReturn_SIPP.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_SIPP.Fields.SIPPYNANSWERID) IsNot Nothing Then

				Dim objText_SIPP As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_SIPP.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36909, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'get yes/no value from FK table
				Dim objYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, objTaxReturn_SIPP.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_SIPP.Fields.SIPPYNANSWERID), False)
				' A failed or non-single lookup of the yes/no name throws rather than printing a
				' blank answer.
				If Not objYNAnswer.Success Then
					Throw New CacheItemException(objYNAnswer, False, False)
				End If
				If Not objYNAnswer.IsSingleRow Then
					Throw New CacheItemException(objYNAnswer, True, False)
				End If

				'add the answer text to the report
				objText_SIPP.AddParagraph(objYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

				_report.AddSection(objText_SIPP, SpacerType.NoBorder)

			End If

			' As with the pension notes, an empty string still renders; only a null skips the
			' block.
			If objTaxReturn_SIPP.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_SIPP.Fields.SIPPNOTES) IsNot Nothing Then

				Dim objText_SIPPNotes As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_SIPPNotes.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36908, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'add the answer text to the report
				objText_SIPPNotes.AddParagraph(objTaxReturn_SIPP.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_SIPP.Fields.SIPPNOTES), True)

				_report.AddSection(objText_SIPPNotes, SpacerType.NoBorder)

			End If

			' This bold view-cell caption is added unconditionally, after any answer blocks and
			' before the fallback line. Example: with both fields null, the output is the title,
			' this caption, then "No answers provided".
			_report.AddTextSection(CaptionHelper.GetViewCellCaption(InterviewScreenCaptionID:=34166, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, fontSize:=10, isBoldFont:=True, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)

			' The flag reflects only the yes/no and notes blocks; the caption above does not count
			' as an answer.
			If Not bln_QuestionAnswered Then
				_report.AddTextSection("No answers provided", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)
			End If

			_report.AddVerticalSpacerSection(linesOfSpace:=1)

		End If

	End Sub

	''' <summary>
	''' Adds only a large centred "Wrap Up" heading, and only when the question-set query returns
	''' rows. It adds no answers and no spacer.
	''' </summary>
	Private Sub WrapUpGroupSection()

		Dim objReturnWrapUp As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 9)
		' A failed fetch throws; an empty result simply leaves the heading out.
		If Not objReturnWrapUp.Success Then
			Throw New CacheItemException(objReturnWrapUp, False, False)
		End If

		If Not objReturnWrapUp.IsEmpty Then

			_report.AddTextSection("Wrap Up", 1000, alignmentH:=AlignmentH.Center, border:=AbstractBorderType.All, isSectionTitle:=True, fontSize:=30, includeFrontSpacer:=True, includeBackSpacer:=True, spacerType:=SpacerType.NoBorder)

		End If

	End Sub

	''' <summary>
	''' Adds a bookmark and then a dark-grey section title for the final disclosure, and only when
	''' its question set has rows for this return.
	''' </summary>
	Private Sub FinalDisclosureSection()

		Dim objFinalDisclosure As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(24, _taxReturnID, False, True)
		If Not objFinalDisclosure.Success Then
			Throw New CacheItemException(objFinalDisclosure, False, False)
		End If

		If Not objFinalDisclosure.IsEmpty Then

			' The bookmark is added before the title so that it points at the heading text that
			' follows it, and it uses the same name as the heading.
			_report.AddBookmarkSection("Final Disclosure")
			_report.AddTextSection("Final Disclosure", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, isSectionTitle:=True, fontSize:=13, fontColour:=Drawing.Color.Black, backgroundColour:=Drawing.Color.DarkGray, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)

		End If

	End Sub

	''' <summary>
	''' Renders the last-tax-return topic, which has up to three answer blocks: a lookup-backed year
	''' type, a lookup-backed filer, and free text.
	''' </summary>
	Private Sub TaxReturn_LastTaxFileYear()

		Dim objTaxReturn_Section As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, TaxReturnID:=_taxReturnID, TaxReturnMenuSectionID:=9)
		If Not objTaxReturn_Section.Success Then
			Throw New CacheItemException(objTaxReturn_Section, False, False)
		End If

		If Not objTaxReturn_Section.IsEmpty Then

			_report.AddTextSection("Last Tax Return", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, isSectionTitle:=True, fontSize:=10, fontColour:=Drawing.Color.Black, backgroundColour:=Drawing.Color.LightGray, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)

			'create the strongly typed object for the row in the database (in datarow format for consumption by our templates)
			Dim objTaxReturn_LastTaxFileYear As CacheItem = RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.Get(_taxReturnID)
			If Not objTaxReturn_LastTaxFileYear.Success Then
				Throw New CacheItemException(objTaxReturn_LastTaxFileYear, False, False)
			End If
			' Requires exactly one row, because all three blocks below read Rows(0).
			If Not objTaxReturn_LastTaxFileYear.IsSingleRow Then
				Throw New CacheItemException(objTaxReturn_LastTaxFileYear, True, False)
			End If

			Dim bln_QuestionAnswered As Boolean
			' A null year-type ID skips this block. The other two fields are still checked
			' independently, so any combination of the three can appear.
			If objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LASTTAXFILEYEARTYPEID) IsNot Nothing Then

				Dim objText_LastTaxFileYear As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_LastTaxFileYear.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36420, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'get the lookup answer description from FK table
				Dim objLastTaxFileYearType As CacheItem = RENNONOR.DataLayer.LastTaxFileYearType.Get(LastTaxFileYearTypeID:=objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LASTTAXFILEYEARTYPEID))
				' The year-type name must resolve to exactly one lookup row, otherwise the
				' exception stops the report after the title has been added.
				If Not objLastTaxFileYearType.Success Then
					Throw New CacheItemException(objLastTaxFileYearType, False, False)
				End If
				If Not objLastTaxFileYearType.IsSingleRow Then
					Throw New CacheItemException(objLastTaxFileYearType, True, False)
				End If

				'add the answer text to the report
				objText_LastTaxFileYear.AddParagraph(objLastTaxFileYearType.Data.Rows(0).Field(Of String)(LastTaxFileYearType.Fields.LASTTAXFILEYEARTYPENAME), True)

				_report.AddSection(objText_LastTaxFileYear, SpacerType.NoBorder)

			End If

			' This check is independent of the year-type block, so a filer can be shown even when
			' no year type was chosen.
			If objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.TAXFILEBYID) IsNot Nothing Then

				Dim objText_TaxFileBy As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_TaxFileBy.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36437, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'get the lookup answer description from FK table
				Dim objTaxFileBy As CacheItem = RENNONOR.DataLayer.TaxFileBy.Get(objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.TAXFILEBYID), Nothing)
				' Resolves the filer ID to its display name, and throws when the lookup fails or
				' does not return exactly one row.
				If Not objTaxFileBy.Success Then
					Throw New CacheItemException(objTaxFileBy, False, False)
				End If
				If Not objTaxFileBy.IsSingleRow Then
					Throw New CacheItemException(objTaxFileBy, True, False)
				End If

				'add the answer text to the report
				objText_TaxFileBy.AddParagraph(objTaxFileBy.Data.Rows(0).Field(Of String)(TaxFileBy.Fields.TAXFILEBYNAME), True)

				_report.AddSection(objText_TaxFileBy, SpacerType.NoBorder)

			End If

			' Free text is shown whenever it is not null, and even an empty string counts as an
			' answer.
			If objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LASTTAXFILEYEARTEXT) IsNot Nothing Then

				Dim objText_LastTaxFileYearText As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All)
				bln_QuestionAnswered = True

				'add the caption description to the report
				objText_LastTaxFileYearText.AddParagraph(CaptionHelper.GetScreenControlCaption(InterviewScreenCaptionID:=36419, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IncludeCaptionHeader:=True), False)

				'add the answer text to the report
				objText_LastTaxFileYearText.AddParagraph(objTaxReturn_LastTaxFileYear.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LASTTAXFILEYEARTEXT), True)

				_report.AddSection(objText_LastTaxFileYearText, SpacerType.NoBorder)

			End If

			' The fallback line appears only when all three fields are null, for example a row
			' whose year-type ID, filer ID and text are all null.
			If Not bln_QuestionAnswered Then
				_report.AddTextSection("No answers provided", alignmentH:=AlignmentH.Left, border:=AbstractBorderType.All, includeFrontSpacer:=False, includeBackSpacer:=False, spacerType:=SpacerType.NoBorder)
			End If

			_report.AddVerticalSpacerSection(linesOfSpace:=1)

		End If

	End Sub

#End Region

End Class
End Namespace
