' Adds the dependents part of a data-submission report for the current tax return. It first reads
' the question-screen answers for `_taxReturnID` and stops if there are none. Otherwise it reads
' the single dependent row and, for each of its three yes/no answer IDs that holds a value, adds a
' section pairing a screen-control caption with that answer's name. Every caption lookup takes the
' same client, return type, year, spouse and workflow fields of the partial class. Any failed
' query or unexpected row count throws `CacheItemException`.
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements IReport


#Region " Private Members "

#End Region

#Region " Sections "

		''' <summary>
		''' Sections are appended to `_report` strictly in the order written here, so the order of
		''' the blocks below is the order they appear on the page.
		''' </summary>
		Private Sub TaxReturn_Dependent()
			Dim taxReturn_QuestionScreen_Answer_DT = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 11, Nothing)
			' A failed query throws with `False` as the second argument, while the row-count
			' checks further down pass `True`.
			If Not taxReturn_QuestionScreen_Answer_DT.Success Then Throw New CacheItemException(taxReturn_QuestionScreen_Answer_DT, False, False)

			' The heading is written only when that screen has answers.
			If Not taxReturn_QuestionScreen_Answer_DT.IsEmpty Then
				_report.AddTextSection("Dependents",
									   Nothing,
									   AlignmentH.Left,
									   AbstractBorderType.None,
									   True,
									   False,
									   10.0,
									   Color.Black,
									   Color.LightGray,
									   False,
									   False,
									   False,
									   0,
									   Nothing,
									   SpacerType.Empty)
			Else
				' Leaving here means a return with no answers on that screen gets no Dependents
				' heading, no answer blocks, no fallback line and no closing spacer.
				Exit Sub
			End If

			' The dependent row is read only after the heading is known to be needed.
			Dim taxReturn_Dependent_DT = RENNONOR.DataLayer.TaxReturn_Dependent.Get(_taxReturnID, Nothing)
			If Not taxReturn_Dependent_DT.Success Then Throw New CacheItemException(taxReturn_Dependent_DT, False, False)
			' Exactly one row is required, so zero or several rows throw and every `Rows(0)` below
			' refers to that one row.
			If Not taxReturn_Dependent_DT.IsSingleRow Then Throw New CacheItemException(taxReturn_Dependent_DT, True, False)

			' Becomes `True` once any of the three answer blocks is built, and decides whether the
			' "No answers provided" line is written.
			Dim accessToData As Boolean = False

			' A null answer ID skips the whole block, so no caption and no `YNAnswer` lookup
			' happen for that question.
			If taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.DEPENDENTYNANSWERID).HasValue Then
				' The caption and its answer go into one section, so they are added to the report
				' together by a single `AddSection` call.
				Dim section As New NonBreakingTextSection(_report.PageType,
														  AlignmentH.Left,
														  AbstractBorderType.None,
														  False,
														  False,
														  Nothing,
														  Nothing,
														  Nothing,
														  False,
														  False,
														  0,
														  Nothing)

				' The flag is set before the lookup, but a failing lookup throws anyway, so it
				' only matters when the block completes.
				accessToData = True
				section.AddParagraph(CaptionHelper.GetScreenControlCaption(36700,
																		   _clientID,
																		   _taxReturnTypeID,
																		   _taxYear,
																		   _inclSpouse_IsYes,
																		   _workflowTypeID,
																		   True,
																		   Nothing,
																		   Nothing),
									 False, Nothing, Nothing, False, False)

				' The stored ID is turned into display text through `YNAnswer`, and it must match
				' exactly one row.
				Dim YNAnswer_DT = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.DEPENDENTYNANSWERID), False, Nothing)
				If Not YNAnswer_DT.Success Then Throw New CacheItemException(YNAnswer_DT, False, False)
				If Not YNAnswer_DT.IsSingleRow Then Throw New CacheItemException(YNAnswer_DT, True, False)

				' This answer paragraph passes `True` where the caption paragraph passed `False`,
				' the only difference between the two calls.
				section.AddParagraph(YNAnswer_DT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(section, SpacerType.Empty)
			End If

			' Same pattern as the first block, using caption 37640 and the
			' `HOHCONTRIBUTIONYNANSWERID` column.
			If taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.HOHCONTRIBUTIONYNANSWERID).HasValue Then
				Dim section As New NonBreakingTextSection(_report.PageType,
														  AlignmentH.Left,
														  AbstractBorderType.None,
														  False,
														  False,
														  Nothing,
														  Nothing,
														  Nothing,
														  False,
														  False,
														  0,
														  Nothing)

				accessToData = True
				section.AddParagraph(CaptionHelper.GetScreenControlCaption(37640,
																		   _clientID,
																		   _taxReturnTypeID,
																		   _taxYear,
																		   _inclSpouse_IsYes,
																		   _workflowTypeID,
																		   True,
																		   Nothing,
																		   Nothing),
									 False, Nothing, Nothing, False, False)

				Dim YNAnswer_DT = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.HOHCONTRIBUTIONYNANSWERID), False, Nothing)
				If Not YNAnswer_DT.Success Then Throw New CacheItemException(YNAnswer_DT, False, False)
				If Not YNAnswer_DT.IsSingleRow Then Throw New CacheItemException(YNAnswer_DT, True, False)

				section.AddParagraph(YNAnswer_DT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(section, SpacerType.Empty)
			End If

			' Same pattern again, using caption 36721 and the `SPOUSEDEPENDENTYNANSWERID` column.
			If taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.SPOUSEDEPENDENTYNANSWERID).HasValue Then
				Dim section As New NonBreakingTextSection(_report.PageType,
														  AlignmentH.Left,
														  AbstractBorderType.None,
														  False,
														  False,
														  Nothing,
														  Nothing,
														  Nothing,
														  False,
														  False,
														  0,
														  Nothing)

				accessToData = True
				section.AddParagraph(CaptionHelper.GetScreenControlCaption(36721,
																		   _clientID,
																		   _taxReturnTypeID,
																		   _taxYear,
																		   _inclSpouse_IsYes,
																		   _workflowTypeID,
																		   True,
																		   Nothing,
																		   Nothing),
									 False, Nothing, Nothing, False, False)

				Dim YNAnswer_DT = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturn_Dependent_DT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Dependent.Fields.SPOUSEDEPENDENTYNANSWERID), False, Nothing)
				If Not YNAnswer_DT.Success Then Throw New CacheItemException(YNAnswer_DT, False, False)
				If Not YNAnswer_DT.IsSingleRow Then Throw New CacheItemException(YNAnswer_DT, True, False)

				section.AddParagraph(YNAnswer_DT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

				_report.AddSection(section, SpacerType.Empty)
			End If

			' This view-cell caption is written whenever the heading was, whether or not any
			' answer block appeared.
			_report.AddTextSection(CaptionHelper.GetViewCellCaption(34383,
																	_clientID,
																	_taxReturnTypeID,
																	_taxYear,
																	_inclSpouse_IsYes,
																	_workflowTypeID,
																	True,
																	Nothing,
																	Nothing),
								   Nothing,
								   AlignmentH.Left,
								   AbstractBorderType.None,
								   False,
								   False,
								   10.0,
								   Nothing,
								   Nothing,
								   True,
								   False,
								   False,
								   0,
								   Nothing,
								   SpacerType.Empty)
			' For example, if all three answer IDs are null, the flag stays `False`, and the page
			' shows the heading, the view-cell caption, this line and then the spacer.
			If Not accessToData Then
				_report.AddTextSection("No answers provided",
									   Nothing,
									   AlignmentH.Left,
									   AbstractBorderType.None,
									   False,
									   False,
									   Nothing,
									   Nothing,
									   Nothing,
									   False,
									   False,
									   False,
									   0,
									   Nothing,
									   SpacerType.Empty)
			End If
			' Closes the part with one vertical spacer, reached only when the heading was written.
			_report.AddVerticalSpacerSection(1, Nothing, False)
		End Sub

#End Region


	End Class
End Namespace
