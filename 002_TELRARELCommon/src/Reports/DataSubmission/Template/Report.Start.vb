' Compiled only in DEBUG builds, this code adds the opening blocks of a report for one tax return:
' a tax year and country block that lists each start question that has an answer, a large Personal
' Information heading, and a bookmarked Personal Details heading. Each method reads data through
' RENNONOR.DataLayer cache items and throws CacheItemException when a read fails or when one row
' was needed and not found. Sections are appended to the shared _report as the steps run, so the
' order in which callers invoke these methods sets the order of the report. Every caption is
' looked up through CaptionHelper using the same client, return type, tax year, spouse, and
' workflow fields.
#If DEBUG Then

Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Helpers.Reporting
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#If False Then ' declarations kept once, in Report.designer.vb
		Private _report As RalnoRoReport

		''' <summary>
		''' Each caption lookup below receives this field along with the other context fields, so
		''' all captions in the report are resolved for the same return.
		''' </summary>
		Private ReadOnly _taxReturnID As Integer?
		Private ReadOnly _clientID As Integer?
		Private ReadOnly _inclSpouse_IsYes As Boolean
		Private ReadOnly _taxReturnTypeID As Integer?
		Private ReadOnly _workflowTypeID As Integer?
		Private ReadOnly _taxYear As Integer?
#End If


#Region "Construction"

		Private Sub TaxReturn_Start()
			Dim TaxReturn_QuestionScreen_CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 43, Nothing)
			' A failed read aborts the build. An empty result is not an error here; it only skips
			' the whole block below.
			If Not TaxReturn_QuestionScreen_CacheItem.Success Then Throw New CacheItemException(TaxReturn_QuestionScreen_CacheItem, False, False)

			' With no question-screen rows, nothing is added: no heading, no sub-heading, no
			' placeholder, and no spacer.
			If TaxReturn_QuestionScreen_CacheItem.IsEmpty = False Then

				_report.AddTextSection("Tax Year & Country", Nothing, AlignmentH.Left, AbstractBorderType.Borders_1, True, False, 10, Drawing.Color.Black, Drawing.Color.LightGray, False, False, False, 0, Nothing, SpacerType.After)


				' Every answer below is read from Rows(0) of this result, so the start data must
				' come back as exactly one row.
				Dim TaxReturn_Start_CacheItem = RENNONOR.DataLayer.TaxReturn_Start.Get(_taxReturnID, Nothing)
				If Not TaxReturn_Start_CacheItem.Success Then Throw New CacheItemException(TaxReturn_Start_CacheItem, False, False)
				' For a row-count mismatch the exception is built with its second argument True,
				' unlike the read failure on the line above.
				If Not TaxReturn_Start_CacheItem.IsSingleRow() Then Throw New CacheItemException(TaxReturn_Start_CacheItem, True, False)

				' Each question that has an answer sets this to True. If it is still False at the
				' end, a placeholder line is written instead.
				Dim sectionHasData As Boolean = False

				' This sub-heading is added before any answer is checked. It uses
				' GetViewCellCaption, while each question below uses GetScreenControlCaption.
				_report.AddTextSection(CaptionHelper.GetViewCellCaption(33972, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.After)

				'Tax Year									
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.TAXYEAR).HasValue Then
					' Every question follows this pattern. It builds a NonBreakingTextSection with
					' a caption paragraph and then an answer paragraph, which differ only in their
					' second argument. The section is then appended with a spacer after it. For
					' example, a row with TAXYEAR set and COUNTRYID null yields only this section,
					' and the placeholder is skipped.
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True
					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(37371, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
					' The year is shown as stored, with no lookup.
					ques.AddParagraph(TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.TAXYEAR), True, Nothing, Nothing, False, False)
					_report.AddSection(ques, SpacerType.After)
				End If

				'Country
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.COUNTRYID).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True
					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(37683, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' The stored country id is turned into its name. A missing or duplicate
					' country row throws and stops the whole report.
					Dim Country_CacheItem = RENNONOR.DataLayer.Country.Get(TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.COUNTRYID), False, False, False, Nothing)
					If Not Country_CacheItem.Success Then Throw New CacheItemException(Country_CacheItem, False, False)
					If Not Country_CacheItem.IsSingleRow() Then Throw New CacheItemException(Country_CacheItem, True, False)

					ques.AddParagraph(Country_CacheItem.Data.Rows(0).Field(Of String)(Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(ques, SpacerType.After)
				End If

				'Q: Do you want to consent to us submitting your returns for you directly through the SELF platform?
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.CONSENTYNANSWERID).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True
					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(36767, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)


					' The consent answer is stored as an id and shown by the name returned from
					' the YNAnswer lookup. That lookup must return exactly one row.
					Dim YNAnswer_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.CONSENTYNANSWERID), False, Nothing)
					If Not YNAnswer_CacheItem.Success Then Throw New CacheItemException(YNAnswer_CacheItem, False, False)
					If Not YNAnswer_CacheItem.IsSingleRow() Then Throw New CacheItemException(YNAnswer_CacheItem, True, False)

					ques.AddParagraph(YNAnswer_CacheItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(ques, SpacerType.After)

				End If

				'Q: Proforma (Tax Year End Review or Other Exceptional term)?
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.PROFORMAYNANSWERID).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True
					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(49720, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' This is the same id-to-name lookup as the consent question, but it reads the
					' proforma answer field.
					Dim YNAnswer_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.PROFORMAYNANSWERID), False, Nothing)
					If Not YNAnswer_CacheItem.Success Then Throw New CacheItemException(YNAnswer_CacheItem, False, False)
					If Not YNAnswer_CacheItem.IsSingleRow() Then Throw New CacheItemException(YNAnswer_CacheItem, True, False)

					ques.AddParagraph(YNAnswer_CacheItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

					_report.AddSection(ques, SpacerType.After)
				End If

				'Q: Verification Doc (Validation) Social Security Number 
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Start.Fields.COMPOSITEVALIDATESOCIALSECURITYNO) IsNot Nothing Then
					' This field is a string, so an answer counts as present when it is not
					' Nothing, rather than through HasValue.
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True
					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(49771, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
					' The value is passed together with a format pattern as the fourth argument.
					' Captions pass Nothing in that position.
					ques.AddParagraph(TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Start.Fields.COMPOSITEVALIDATESOCIALSECURITYNO), True, Nothing, "{0:aaa-aa-aaaa}", False, False)
					_report.AddSection(ques, SpacerType.After)
				End If

				'Q: Verification Doc (Validation) Date Of Birth
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_Start.Fields.VALIDATEBIRTHDATE).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True

					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(49770, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' Calling .Value is guarded by the HasValue check above. The date is converted
					' with CStr before it reaches AddParagraph, which also gets a date pattern and
					' True as its last argument, unlike every other answer paragraph here.
					ques.AddParagraph(CStr(TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_Start.Fields.VALIDATEBIRTHDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

					_report.AddSection(ques, SpacerType.After)
				End If

				'Q: START Q: COPY FROM LAST YEAR QUESTION SET
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.COPYFROMYNANSWERID).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True

					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(42002, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' This resolves the copy-from-last-year answer id through the same YNAnswer
					' lookup and single-row rule as the other yes/no questions.
					Dim YNAnswer_Ref_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.COPYFROMYNANSWERID), False, Nothing)
					If Not YNAnswer_Ref_CacheItem.Success Then Throw New CacheItemException(YNAnswer_Ref_CacheItem, False, False)
					If Not YNAnswer_Ref_CacheItem.IsSingleRow() Then Throw New CacheItemException(YNAnswer_Ref_CacheItem, True, False)

					ques.AddParagraph(YNAnswer_Ref_CacheItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

					_report.AddSection(ques, SpacerType.After)

				End If
				'Q: END Q: COPY FROM LAST YEAR QUESTION SET

				'Q: START Q: WHICH TAX RETURN DO YOU WANT TO COPY FROM
				If TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.FROMTAXRETURNID).HasValue Then
					Dim ques As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionHasData = True

					ques.AddParagraph(CaptionHelper.GetScreenControlCaption(42001, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' The source tax return id is shown as that return's full name, read from
					' TaxReturn_Simple. That read must return one row.
					Dim Taxreturn_SimpleCacheItem = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturn_Start_CacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Start.Fields.FROMTAXRETURNID), Nothing)
					If Not Taxreturn_SimpleCacheItem.Success Then Throw New CacheItemException(Taxreturn_SimpleCacheItem, False, False)
					If Not Taxreturn_SimpleCacheItem.IsSingleRow() Then Throw New CacheItemException(Taxreturn_SimpleCacheItem, True, False)

					ques.AddParagraph(Taxreturn_SimpleCacheItem.Data.Rows(0).Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME), True, Nothing, Nothing, False, False)

					_report.AddSection(ques, SpacerType.After)

				End If

				'Q: END Q: WHICH TAX RETURN DO YOU WANT TO COPY FROM

				If sectionHasData = False Then
					' This placeholder follows the heading and sub-heading that were already
					' added, so the block still appears even when every answer is empty.
					_report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.Borders_1, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.After)
				End If

				' A single vertical spacer closes the block. It is added only on the path where
				' the question screen had rows.
				_report.AddVerticalSpacerSection(1, Nothing, False)
			End If
		End Sub

		Private Sub PersonalInformationGroupSection()

			' This lookup passes 1 as the fifth argument and Nothing as the first.
			' PersonalDetailsSection uses the reverse, so the two headings can depend on different
			' question-set rows.
			Dim TaxReturn_QuestionSet_CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 1, Nothing)
			' A failed read throws. An empty one only leaves the heading out.
			If Not TaxReturn_QuestionSet_CacheItem.Success Then Throw New CacheItemException(TaxReturn_QuestionSet_CacheItem, False, False)

			If TaxReturn_QuestionSet_CacheItem.IsEmpty = False Then

				' This centred heading is the only section in the file given a width (1000) and
				' size 30. It is written only when the question-set lookup found rows.
				_report.AddTextSection("Personal Information", 1000, AlignmentH.Center, AbstractBorderType.Borders_1, True, False, 30, Nothing, Nothing, False, True, True, 0, Nothing, SpacerType.After)

			End If

		End Sub

		Private Sub PersonalDetailsSection()

			' This lookup passes 1 as the first argument and Nothing as the fifth, the reverse of
			' PersonalInformationGroupSection.
			Dim TaxReturn_QuestionSet_CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(1, _taxReturnID, False, True, Nothing, Nothing)
			If Not TaxReturn_QuestionSet_CacheItem.Success Then Throw New CacheItemException(TaxReturn_QuestionSet_CacheItem, False, False)

			' Both the bookmark and the heading are skipped when no question-set rows come back.
			If TaxReturn_QuestionSet_CacheItem.IsEmpty = False Then

				' The bookmark is added immediately before the heading of the same name, so it
				' sits at that heading's position in the section order.
				_report.AddBookmarkSection("Personal Details")
				' The grey-background heading uses size 13, larger than the size 10 tax year
				' block. No answers or placeholder follow it here.
				_report.AddTextSection("Personal Details", Nothing, AlignmentH.Left, AbstractBorderType.Borders_1, True, False, 13, Drawing.Color.Black, Drawing.Color.DarkGray, False, False, False, 0, Nothing, SpacerType.After)


			End If
		End Sub

#End Region
	End Class
End Namespace

#End If
