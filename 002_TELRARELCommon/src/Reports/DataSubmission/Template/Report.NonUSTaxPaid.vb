' Writes the non-US tax payments part of the report for the current tax return, using the return,
' client, year and workflow fields shared across the partial class. A question-screen lookup
' decides whether the part appears at all. If it does, a heading is written, the single non-US tax
' row is loaded, and each of three yes/no answer IDs that holds a value is shown as a caption
' paragraph followed by the answer's name. Any failed or wrongly sized lookup throws a
' CacheItemException and stops the report.
Imports System.Drawing
Imports RalnoRo.Reporting.Builders
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.BL.Convert
Imports TELRAREL.Common.BL.TaxCalc
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Sections

Namespace Reports.DataSubmission.Template
Partial Public Class Report
	Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Variables"

#End Region

	Private Sub TaxReturn_NonUSTaxPaid()
		' Reused: it first holds the question-screen result, then the non-US tax row.
		Dim ci As CacheItem
		' Starts False and is set by any of the three answer blocks; it decides whether the
		' fallback text is written.
		Dim populated As Boolean

		' Create CacheItem for NonUSTaxPaid Section
		ci = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 40, Nothing)

		' Check that no error has occurred
		If ci.Success = False Then
			' A failed lookup is thrown even when no data would be printed.
			Throw New Structures.CacheItemException(ci, False, False)
		End If

		' When the question-screen lookup returns nothing, the whole part is skipped, heading
		' included.
		If ci.IsEmpty = False Then
			_report.AddTextSection("Non-US Tax Payments or Refunds", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Normal)

			' Create CacheItem for Non-US Tax Payments or Refunds Data
			ci = RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Get(_taxReturnID, Nothing)

			' Check that no error has occurred
			If ci.Success = False Then
				' The failure case is checked first, so the row-count check runs only on
				' successful results.
				Throw New Structures.CacheItemException(ci, False, False)

			ElseIf ci.IsSingleRow = False Then
				' Exactly one row is required, because every answer below reads only Rows(0).
				Throw New Structures.CacheItemException(ci, True, False)
			End If

			' Add view cell caption, indent for subsequent content
			_report.AddTextSection( _
				CaptionHelper.GetViewCellCaption(34161, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), _
				Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10.0, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Normal)

			' Add answers to report
			If ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXYNANSWERID).HasValue Then
				' Each answer gets its own section so that its caption and answer paragraphs are
				' added to the report together.
				Dim ps As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
				populated = True
				' The caption paragraph is added with the first flag False, while the answer
				' paragraph uses True.
				ps.AddParagraph(CaptionHelper.GetScreenControlCaption(36897, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), _
				False, Nothing, Nothing, False, False)

				' The stored answer ID is the key for the yes/no lookup, whose single row supplies
				' the printed name.
				Dim ci2 = RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXYNANSWERID), False, Nothing)
				If ci2.Success = False Then
					Throw New Structures.CacheItemException(ci2, False, False)
				ElseIf ci2.IsSingleRow = False Then
					Throw New Structures.CacheItemException(ci2, True, False)
				End If
				' If the name column is null, Field(Of String) returns Nothing for the paragraph
				' text.
				ps.AddParagraph(ci2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(ps, SpacerType.Normal)
			End If

			' Same pattern as the block above, with a different answer column and caption ID.
			If ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNYNANSWERID).HasValue Then
				Dim ps As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
				populated = True
				ps.AddParagraph(CaptionHelper.GetScreenControlCaption(42673, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), _
				False, Nothing, Nothing, False, False)

				Dim ci2 = RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNYNANSWERID), False, Nothing)
				If ci2.Success = False Then
					Throw New Structures.CacheItemException(ci2, False, False)
				ElseIf ci2.IsSingleRow = False Then
					Throw New Structures.CacheItemException(ci2, True, False)
				End If
				ps.AddParagraph(ci2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(ps, SpacerType.Normal)
			End If

			' Third and last answer block. A null ID here leaves populated unchanged.
			If ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNFILEYNANSWERID).HasValue Then
				Dim ps As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
				populated = True
				ps.AddParagraph(CaptionHelper.GetScreenControlCaption(49798, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), _
				False, Nothing, Nothing, False, False)

				Dim ci2 = RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNFILEYNANSWERID), False, Nothing)
				If ci2.Success = False Then
					Throw New Structures.CacheItemException(ci2, False, False)
				ElseIf ci2.IsSingleRow = False Then
					Throw New Structures.CacheItemException(ci2, True, False)
				End If
				ps.AddParagraph(ci2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(ps, SpacerType.Normal)
			End If

			' This caption is always written, whether or not any answer blocks were added.
			_report.AddTextSection(CaptionHelper.GetViewCellCaption(34400, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), _
				Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10.0, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Normal)
			' With all three IDs null, only this placeholder follows the caption. For example, IDs
			' of null, 5 and null still set populated, so the placeholder is skipped.
			If Not populated Then _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Normal)


			' Adds vertical space after the part, but only when the part was written.
			_report.AddVerticalSpacerSection(1, Nothing, False)

		End If

	End Sub

End Class
End Namespace
