' Builds the IRA contribution, US student loan interest and Deductions parts of a tax-return
' report from cached data-layer lookups. Each method first checks a question screen or question
' set for _taxReturnID, throws CacheItemException when any lookup fails, and adds nothing when
' that lookup comes back empty. The IRA and student-loan methods then load detail rows and turn
' lookup IDs into display names. For each field that has a value, they append a
' NonBreakingTextSection holding a caption paragraph and a value paragraph. All three methods
' write to the shared _report and read the caption context fields (_clientID, _taxReturnTypeID,
' _taxYear, _inclSpouse_IsYes, _workflowTypeID).
Imports System.Drawing
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport


		''' <summary>
		''' Runs only when question screen 128 has rows for this return. It writes one group of
		''' sections per contribution in the simple list, with a vertical line section between
		''' groups as decided by IsNotLast.
		''' </summary>
		Private Sub TaxReturn_IRAAccountGrid()
			Dim item As CacheItem

			item = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 128, Nothing)

			If item.Success = False Then
				' The second CacheItemException argument is False for a failed lookup and True
				' only where a single-row check fails below.
				Throw New CacheItemException(item, False, False)
			End If

			If item.IsEmpty = False Then
				Dim itemTaxIRAContribution_SimpleList As CacheItem = DataLayer.TaxIRAContribution_SimpleList.Get(_taxReturnID, Nothing)

				If itemTaxIRAContribution_SimpleList.Success = False Then
					Throw New CacheItemException(itemTaxIRAContribution_SimpleList, False, False)
				End If

				_report.AddTextSection("IRA Contribution Details", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Small)

				For Each row As DataRow In itemTaxIRAContribution_SimpleList.Data.Rows
					' A list row whose contribution ID is null is skipped completely, so it adds
					' no spacer or line section either.
					If row.Field(Of Integer?)(TaxIRAContribution_SimpleList.Fields.TAXIRACONTRIBUTIONID).HasValue Then
						Dim itemTaxIRAContribution As CacheItem = DataLayer.TaxIRAContribution.Get(row.Field(Of Integer?)(TaxIRAContribution_SimpleList.Fields.TAXIRACONTRIBUTIONID), Nothing)

						If itemTaxIRAContribution.Success = False Then
							Throw New CacheItemException(itemTaxIRAContribution, False, False)
						End If

						' The contribution must resolve to exactly one row, because every field
						' below is read from Rows(0) without further checks.
						If itemTaxIRAContribution.IsSingleRow = False Then
							Throw New CacheItemException(itemTaxIRAContribution, True, False)
						End If

						' Each field group is added only when its column is non-null, so an unset
						' field leaves neither a caption nor a blank value.
						If itemTaxIRAContribution.Data.Rows(0).Field(Of Integer?)(TaxIRAContribution.Fields.TSJTYPEID).HasValue Then
							Dim itemTPSTSECTION7703 As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

							' The caption text comes from CaptionHelper, keyed by screen-control
							' ID 46486 and the return's client, type, year, spouse and workflow
							' context. Labels can therefore vary between returns.
							itemTPSTSECTION7703.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46486, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

							Dim itemTSJType As CacheItem = DataLayer.TSJType.Get(itemTaxIRAContribution.Data.Rows(0).Field(Of Integer?)(TaxIRAContribution.Fields.TSJTYPEID), False, Nothing)

							If itemTSJType.Success = False Then
								Throw New CacheItemException(itemTSJType, False, False)
							End If

							If itemTSJType.IsSingleRow = False Then
								Throw New CacheItemException(itemTSJType, True, False)
							End If

							' The value paragraph passes True where the caption paragraph passes
							' False. The text is the TSJ type name taken from the single lookup
							' row.
							itemTPSTSECTION7703.AddParagraph(itemTSJType.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)


							_report.AddSection(itemTPSTSECTION7703, SpacerType.Small)
						End If

						If itemTaxIRAContribution.Data.Rows(0).Field(Of Integer?)(TaxIRAContribution.Fields.IRATYPEID).HasValue Then
							Dim itemTaxComboBox7 As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

							itemTaxComboBox7.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46483, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

							' The IRA type ID goes through the same resolve-and-check pattern as
							' the TSJ type: it must return exactly one row, whose IRATYPENAME is
							' shown.
							Dim itemIRAType As CacheItem = DataLayer.IRAType.Get(itemTaxIRAContribution.Data.Rows(0).Field(Of Integer?)(TaxIRAContribution.Fields.IRATYPEID), Nothing)

							If itemIRAType.Success = False Then
								Throw New CacheItemException(itemIRAType, False, False)
							End If

							If itemIRAType.IsSingleRow = False Then
								Throw New CacheItemException(itemIRAType, True, False)
							End If

							itemTaxComboBox7.AddParagraph(itemIRAType.Data.Rows(0).Field(Of String)(IRAType.Fields.IRATYPENAME), True, Nothing, Nothing, False, False)


							_report.AddSection(itemTaxComboBox7, SpacerType.Small)
						End If

						If itemTaxIRAContribution.Data.Rows(0).Field(Of Decimal?)(TaxIRAContribution.Fields.CONTRIBUTIONAMT).HasValue Then
							Dim itemTaxNumber3 As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

							itemTaxNumber3.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46482, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

							' The amount is passed as text with the pattern ###,0.00, which gives
							' thousands separators and two decimals; for example, 1234.5 becomes
							' 1,234.50.
							itemTaxNumber3.AddParagraph(CStr(itemTaxIRAContribution.Data.Rows(0).Field(Of Decimal?)(TaxIRAContribution.Fields.CONTRIBUTIONAMT).Value), True, Nothing, "{0:###,0.00}", True, False)

							_report.AddSection(itemTaxNumber3, SpacerType.Small)
						End If

						' The prior-year amount uses caption 49848 and is handled the same way as
						' the current contribution amount.
						If itemTaxIRAContribution.Data.Rows(0).Field(Of Decimal?)(TaxIRAContribution.Fields.PRIORYEARCONTRIBUTIONAMT).HasValue Then
							Dim itemTextBox21 As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

							itemTextBox21.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49848, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

							itemTextBox21.AddParagraph(CStr(itemTaxIRAContribution.Data.Rows(0).Field(Of Decimal?)(TaxIRAContribution.Fields.PRIORYEARCONTRIBUTIONAMT).Value), True, Nothing, "{0:###,0.00}", True, False)

							_report.AddSection(itemTextBox21, SpacerType.Small)
						End If

						' The spacer is added for every contribution that has an ID, even when
						' none of its four fields had a value.
						_report.AddVerticalSpacerSection(1, Nothing, False)

						' The line separator goes only between groups, so no line follows the
						' final contribution.
						If Helpers.GeneralHelpers.IsNotLast(row) Then
							_report.AddVerticalLineSection()
						End If
					End If
				Next
			End If
		End Sub


		''' <summary>
		''' Runs only when question screen 32 has rows. Unlike the IRA block, the heading is written
		''' before the detail lookup, and that lookup must return exactly one row. A return that has
		''' the screen but no student-loan record therefore throws after the heading has already
		''' been added.
		''' </summary>
		Private Sub TaxReturn_USStudentLoan()
			Dim item As CacheItem
			' Only the yes/no answer below sets this flag, so it decides whether the "No answers
			' provided" note appears.
			Dim hasAnswers As Boolean = False

			item = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 32, Nothing)

			If item.Success = False Then
				Throw New CacheItemException(item, False, False)
			End If

			If item.IsEmpty = False Then
				_report.AddTextSection("US Student Loan Interest", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Small)

				Dim itemTaxReturn_USStudentLoan As CacheItem = DataLayer.TaxReturn_USStudentLoan.Get(_taxReturnID, Nothing)

				If itemTaxReturn_USStudentLoan.Success = False Then
					Throw New CacheItemException(itemTaxReturn_USStudentLoan, False, False)
				End If

				If itemTaxReturn_USStudentLoan.IsSingleRow = False Then
					Throw New CacheItemException(itemTaxReturn_USStudentLoan, True, False)
				End If

				If itemTaxReturn_USStudentLoan.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USStudentLoan.Fields.USSTUDENTLOANYNANSWERID).HasValue Then
					Dim itemTPSTSECTION4801 As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					hasAnswers = True

					itemTPSTSECTION4801.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36921, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' The stored yes/no answer ID is resolved to its YNANSWERNAME through the
					' YNAnswer lookup, which must also return a single row.
					Dim itemYNAnswer As CacheItem = DataLayer.YNAnswer.Get(False, itemTaxReturn_USStudentLoan.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USStudentLoan.Fields.USSTUDENTLOANYNANSWERID), False, Nothing)

					If itemYNAnswer.Success = False Then
						Throw New CacheItemException(itemYNAnswer, False, False)
					End If

					If itemYNAnswer.IsSingleRow = False Then
						Throw New CacheItemException(itemYNAnswer, True, False)
					End If

					itemTPSTSECTION4801.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)


					_report.AddSection(itemTPSTSECTION4801, SpacerType.Small)
				End If

				' This view-cell caption (34157) is added every time, whether or not an answer
				' exists, and it comes before any "No answers provided" note.
				_report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(34157, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10.0, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Small)

				' The note appears only when USSTUDENTLOANYNANSWERID was null, because that is the
				' only place hasAnswers is set to True.
				If hasAnswers = False Then
					_report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Small)
				End If

				' A trailing spacer closes the student-loan block, matching the spacer added after
				' each IRA contribution.
				_report.AddVerticalSpacerSection(1, Nothing, False)
			End If
		End Sub


		''' <summary>
		''' Writes only a bookmark and a heading when question set 66 has rows, and no detail. The
		''' heading uses 13-point text on dark gray, compared with 10-point on light gray for the
		''' sub-blocks above.
		''' </summary>
		Private Sub DeductionsSection()
			Dim item As CacheItem = DataLayer.TaxReturn_QuestionSet.Get(66, _taxReturnID, False, True, Nothing, Nothing)

			If item.Success = False Then
				Throw New CacheItemException(item, False, False)
			End If

			If item.IsEmpty = False Then
				_report.AddBookmarkSection("Deductions")

				_report.AddTextSection("Deductions", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 13.0, Color.Black, Color.DarkGray, False, False, False, 0, Nothing, SpacerType.Small)
			End If
		End Sub
	End Class
End Namespace
