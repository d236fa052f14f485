' Builds three dividend parts of a tax return report: a US dividend answer block, a list of each
' US dividend's details, and a non-US dividend answer block. Each part is appended to the shared
' _report in whatever order the methods are called. Each method first runs a question-screen
' lookup for _taxReturnID and writes nothing when that lookup is empty. Any failed data-layer
' lookup throws CacheItemException and stops the report, as does a lookup that must return one row
' but does not. Captions come from CaptionHelper using the shared client, return type, year,
' spouse and workflow fields.
Imports System.Drawing
Imports RalnoRo.Reporting.Common
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.ChromeMeta
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Variables"

#End Region

#Region "Tax Return - Cross Border"

		''' <summary>
		''' Writes a heading, up to two caption/answer pairs, a closing caption, and a "No answers
		''' provided" note when neither pair was written; answers records whether any pair was
		''' added.
		''' </summary>
		Private Sub TaxReturn_USDividend()
			Dim answers As Boolean = False
			Dim taxreturn_questionscreen As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 54, Nothing)
			If Not taxreturn_questionscreen.Success Then Throw New Structures.CacheItemException(taxreturn_questionscreen, False, False)

			' The whole block, heading included, is skipped when the question-screen lookup is
			' empty, so this topic then leaves no trace in the report.
			If taxreturn_questionscreen.IsEmpty = False Then
				_report.AddTextSection("US Dividend Income", Nothing _
									   , AlignmentH.Left, AbstractBorderType.Line, True, False, 10 _
									   , Color.Black, Color.LightGray)

				'get record
				Dim taxreturn_usdividend As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.Get(_taxReturnID, Nothing)
				If Not taxreturn_usdividend.Success Then Throw New Structures.CacheItemException(taxreturn_usdividend, False, False)
				' Row 0 is read below without further checks, so any result other than exactly one
				' row must stop here.
				If Not taxreturn_usdividend.IsSingleRow Then Throw New Structures.CacheItemException(taxreturn_usdividend, True, False)

				' The stored answer is an ID that is resolved to its display name below; a null ID
				' skips this pair and leaves answers unchanged.
				If taxreturn_usdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USDividend.Fields.USDIVIDENDYNANSWERID).HasValue _
				Then
					' The caption and its value go into one section, so they are added to the
					' report together as a unit.
					Dim tSection As New NonBreakingTextSection(_report.PageType)
					answers = True
					tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(36787, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
					'get descrip..
					Dim list_ynanswer As CacheItem = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, taxreturn_usdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USDividend.Fields.USDIVIDENDYNANSWERID), False, Nothing)
					If Not list_ynanswer.Success Then Throw New Structures.CacheItemException(list_ynanswer, False, False)
					If Not list_ynanswer.IsSingleRow Then Throw New Structures.CacheItemException(list_ynanswer, True, False)
					' Value paragraphs pass True as the second argument, while caption paragraphs
					' pass only the text; the same split holds throughout this file.
					tSection.AddParagraph(list_ynanswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
					_report.AddSection(tSection)
				End If

				' Follows the same pattern as the pair above, but the name comes from the
				' Form1099AnswerType list instead of YNAnswer.
				If taxreturn_usdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USDividend.Fields.USDIVIDENDFORM1099ANSWERTYPEID).HasValue _
				Then
					Dim tSection As New NonBreakingTextSection(_report.PageType)
					answers = True
					tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46066, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
					'get descrip..
					Dim list_form1099answertype As CacheItem = Helpers.RENNONOR.DataLayer.Form1099AnswerType.Get(taxreturn_usdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USDividend.Fields.USDIVIDENDFORM1099ANSWERTYPEID), Nothing)
					If Not list_form1099answertype.Success Then Throw New Structures.CacheItemException(list_form1099answertype, False, False)
					If Not list_form1099answertype.IsSingleRow Then Throw New Structures.CacheItemException(list_form1099answertype, True, False)
					tSection.AddParagraph(list_form1099answertype.Data.Rows(0).Field(Of String)(Form1099AnswerType.Fields.FORM1099ANSWERNAME), True)
					_report.AddSection(tSection)
				End If

				' This caption is written whether or not any answer was set, so it always comes
				' before the optional "No answers provided" note.
				_report.AddTextSection(CaptionHelper.GetViewCellCaption(33851, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing _
									   , AlignmentH.Left, AbstractBorderType.Line, False, False, 10 _
									   , Nothing, Nothing, True, False, False)

				' Example: if both IDs are null, answers stays False, and only the heading, the
				' caption above and this note are written.
				If answers = False Then
					_report.AddTextSection("No answers provided")
				End If

				'spacer
				_report.AddVerticalSpacerSection(1)
			End If
		End Sub

		''' <summary>
		''' For each dividend row of the return, loads the full record and writes a caption/value
		''' pair for each field that is not null, with separators between entries.
		''' </summary>
		Private Sub TaxReturn_USDividendGrid()
			Dim taxreturn_questionscreen As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 107, Nothing)
			If Not taxreturn_questionscreen.Success Then Throw New Structures.CacheItemException(taxreturn_questionscreen, False, False)

			If taxreturn_questionscreen.IsEmpty = False Then
				'get grid
				Dim list_taxdividend_ussimplelist As CacheItem = Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.Get(_taxReturnID, Nothing)
				' Only Success is checked here, so an empty list still writes the heading below,
				' followed by no entries.
				If Not list_taxdividend_ussimplelist.Success Then Throw New Structures.CacheItemException(list_taxdividend_ussimplelist, False, False)

				_report.AddTextSection("US Dividend Income Details", Nothing _
									   , AlignmentH.Left, AbstractBorderType.Line, True, False, 10 _
									   , Color.Black, Color.LightGray)

				For Each row As DataRow In list_taxdividend_ussimplelist.Data.Rows
					' A row with a null TAXDIVIDENDID is skipped entirely, including its spacer
					' and separator line.
					If row.Field(Of Int32?)(TaxDividend_USSimpleList.Fields.TAXDIVIDENDID) IsNot Nothing _
					Then

						'get taxdividend
						Dim taxdividend As CacheItem = Helpers.RENNONOR.DataLayer.TaxDividend.Get(row.Field(Of Int32?)(TaxDividend_USSimpleList.Fields.TAXDIVIDENDID), Nothing)
						If Not taxdividend.Success Then Throw New Structures.CacheItemException(taxdividend, False, False)
						If Not taxdividend.IsSingleRow Then Throw New Structures.CacheItemException(taxdividend, True, False)

						' "Is Nothing = False" evaluates as (Is Nothing) = False, so the block
						' runs only when PAYERNAME has a value.
						If taxdividend.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.PAYERNAME) Is Nothing = False _
						Then
							Dim tSection As New NonBreakingTextSection(_report.PageType)
							tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(45764, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
							tSection.AddParagraph(taxdividend.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.PAYERNAME), True)
							_report.AddSection(tSection)
						End If

						' TSJTYPEID is resolved to its name through the TSJType lookup, in the
						' same way the answer IDs are resolved in the other two methods.
						If taxdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxDividend.Fields.TSJTYPEID) Is Nothing = False _
						Then
							Dim tSection As New NonBreakingTextSection(_report.PageType)
							tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(45770, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
							'get descrip..
							Dim list_tsjtype As CacheItem = Helpers.RENNONOR.DataLayer.TSJType.Get(taxdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxDividend.Fields.TSJTYPEID), False, Nothing)
							If Not list_tsjtype.Success Then Throw New Structures.CacheItemException(list_tsjtype, False, False)
							If Not list_tsjtype.IsSingleRow Then Throw New Structures.CacheItemException(list_tsjtype, True, False)
							'finish
							tSection.AddParagraph(list_tsjtype.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True)
							_report.AddSection(tSection)
						End If

						If taxdividend.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.DIVIDENDAMT) Is Nothing = False _
						Then
							Dim tSection As New NonBreakingTextSection(_report.PageType)
							tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(45763, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
							' Calling .Value cannot throw here, because the check above guarantees
							' a value; CStr turns it into text using the current culture before
							' AddParagraph receives the format and currency options.
							tSection.AddParagraph(CStr(taxdividend.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.DIVIDENDAMT).Value), True, formatString:="{0:###,0.00}", isCurrency:=True)
							_report.AddSection(tSection)
						End If

						If taxdividend.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.TAXAMT) Is Nothing = False _
						Then
							Dim tSection As New NonBreakingTextSection(_report.PageType)
							tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(45765, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
							' The tax amount is written the same way as the dividend amount, and
							' only when TAXAMT is not null.
							tSection.AddParagraph(CStr(taxdividend.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.TAXAMT).Value), True, formatString:="{0:###,0.00}", isCurrency:=True)
							_report.AddSection(tSection)
						End If


						'spacer
						_report.AddVerticalSpacerSection(1)
						' Every written entry gets a spacer, but the separator line is added only
						' when IsNotLast holds; for example, with three rows, lines follow only
						' the first and second entries.
						If GeneralHelpers.IsNotLast(row) Then
							_report.AddVerticalLineSection()
						End If
					End If
				Next

			End If
		End Sub

		''' <summary>
		''' Has the same shape as TaxReturn_USDividend but with a single answer, so answers becomes
		''' True only when NONUSDIVIDENDYNANSWERID is set.
		''' </summary>
		Private Sub TaxReturn_NonUSDividend()
			Dim answers As Boolean = False
			Dim taxreturn_questionscreen As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 56, Nothing)
			If Not taxreturn_questionscreen.Success Then Throw New Structures.CacheItemException(taxreturn_questionscreen, False, False)

			If taxreturn_questionscreen.IsEmpty = False Then
				_report.AddTextSection("Non-US Dividend Income", Nothing _
									   , AlignmentH.Left, AbstractBorderType.Line, True, False, 10 _
									   , Color.Black, Color.LightGray)

				'get record
				Dim taxreturn_nonusdividend As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.Get(_taxReturnID, Nothing)
				If Not taxreturn_nonusdividend.Success Then Throw New Structures.CacheItemException(taxreturn_nonusdividend, False, False)
				' Row 0 is read without further checks below, so a result that is not exactly one
				' row throws here.
				If Not taxreturn_nonusdividend.IsSingleRow Then Throw New Structures.CacheItemException(taxreturn_nonusdividend, True, False)

				If taxreturn_nonusdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_NonUSDividend.Fields.NONUSDIVIDENDYNANSWERID).HasValue _
				Then
					Dim tSection As New NonBreakingTextSection(_report.PageType)
					answers = True
					tSection.AddParagraph(CaptionHelper.GetScreenControlCaption(36789, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
					'get descrip..
					Dim list_ynanswer As CacheItem = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, taxreturn_nonusdividend.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_NonUSDividend.Fields.NONUSDIVIDENDYNANSWERID), False, Nothing)
					If Not list_ynanswer.Success Then Throw New Structures.CacheItemException(list_ynanswer, False, False)
					If Not list_ynanswer.IsSingleRow Then Throw New Structures.CacheItemException(list_ynanswer, True, False)
					tSection.AddParagraph(list_ynanswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
					_report.AddSection(tSection)
				End If

				' This caption is written unconditionally, ahead of the optional note.
				_report.AddTextSection(CaptionHelper.GetViewCellCaption(34303, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing _
									   , AlignmentH.Left, AbstractBorderType.Line, False, False, 10 _
									   , Nothing, Nothing, True, False, False)

				' Example: a null NONUSDIVIDENDYNANSWERID leaves answers False, so this note
				' follows the heading and the caption.
				If answers = False Then
					_report.AddTextSection("No answers provided")
				End If

				'spacer
				_report.AddVerticalSpacerSection(1)
			End If
		End Sub

#End Region

	End Class
End Namespace
