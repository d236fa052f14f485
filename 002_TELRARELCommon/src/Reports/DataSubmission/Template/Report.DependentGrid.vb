' Builds the dependent-details part of a data-submission report for one tax return. It first
' checks that question screen 12 has data for the return, then loads the return's dependent list
' and fetches each dependent's full record one at a time. Each populated field becomes its own
' caption-and-value section, and relationship and yes/no answer IDs are looked up to get display
' names. Every data-layer result is checked for Success, and single-record lookups also for
' IsSingleRow; a failed check throws CacheItemException and stops rendering there. It reads the
' return, client, year, spouse and workflow context from fields shared across the partial Report
' class.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.ALF
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Newtonsoft.Json

Namespace Reports.DataSubmission.Template
    Partial Public Class Report

#Region "Sections/Screens"

		''' <summary>
		''' Appends the dependents block to _report; the sections are added in a fixed order, so
		''' their order in the report is the order of the If blocks below.
		''' </summary>
		Private Sub TaxReturn_DependentGrid()

			' Screen 12 acts as a gate: when it holds nothing for this return, the method exits
			' before writing even the heading, so a return without that screen gets no dependents
			' block at all.
			Dim questionScreen = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(taxReturnID:=_taxReturnID, screenID:=12)
			' A failed load throws instead of being treated as empty, so a data-layer error cannot
			' pass for "no dependents".
			If Not questionScreen.Success Then Throw New CacheItemException(questionScreen)
			If questionScreen.IsEmpty Then Exit Sub

			' The simple list supplies the dependent IDs; the full details of each dependent are
			' fetched per row inside the loop.
			Dim dependentList = RENNONOR.DataLayer.TaxDependent_SimpleList.Get(taxReturnID:=_taxReturnID)
			If Not dependentList.Success Then Throw New CacheItemException(dependentList)

			' The heading is added only after both loads succeed. With an empty dependent list the
			' heading still appears, followed by nothing.
			_report.AddTextSection("Dependent Details",
								  alignmentH:=AlignmentH.Left)

			For Each row As DataRow In dependentList.Data.Rows

				' Rows with a null ID are skipped before any lookup, so they add no sections and
				' no spacer.
				If row.Field(Of Int32?)(TaxDependent_SimpleList.Fields.TAXDEPENDENTID) Is Nothing Then Continue For
				' One data-layer call per dependent, plus one more for each relationship or yes/no
				' answer ID that is set.
				Dim dependentItem = RENNONOR.DataLayer.TaxDependent.Get(taxDependentID:=row.Field(Of Int32?)(TaxDependent_SimpleList.Fields.TAXDEPENDENTID))

				If Not dependentItem.Success Then Throw New CacheItemException(dependentItem)
				' Exactly one row is required, which makes every Rows(0) access below valid.
				If Not dependentItem.IsSingleRow Then Throw New CacheItemException(dependentItem, True)

				' Each optional field follows the same pattern: only a non-null value produces a
				' section, so absent data leaves no empty caption. An empty string is not Nothing,
				' so it still produces a caption with a blank value.
				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.FIRSTNAME) IsNot Nothing Then
					' Each field gets its own section holding the caption paragraph and the value
					' paragraph, so the two are added to the report as one unit.
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					' The caption text comes from CaptionHelper, keyed by caption ID together with
					' client, return type, tax year, spouse flag and workflow. The same field can
					' therefore carry a different label in each context.
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37250, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					' In every caption/value pair here, the second AddParagraph argument is False
					' for the caption and True for the value.
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.FIRSTNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				' Middle name uses the same non-null check as first name, so a dependent with no
				' middle name simply shows no middle-name line.
				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.MIDDLENAME) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=44617, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.MIDDLENAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If
				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.LASTNAME) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37251, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.LASTNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				' Field(Of DateTime?) turns a DBNull column into Nothing, which is what lets this
				' check skip absent dates.
				If dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.BIRTHDATE) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36746, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					' The date is turned into a string with CStr, which follows the current
					' culture, and passed with the "{0:dd MMM yyyy}" format and a final True. That
					' final flag is True only on the three date fields.
					field.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.BIRTHDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
					_report.AddSection(field)
				End If

				' The relationship is stored as an ID. The name lookup runs only when the ID is
				' set, so no lookup happens for dependents without one.
				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.TAXRELATIONSHIPID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37253, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					Dim relationshipItem = RENNONOR.DataLayer.TaxRelationship.Get(taxRelationshipID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.TAXRELATIONSHIPID))

					If Not relationshipItem.Success Then Throw New CacheItemException(relationshipItem)
					' As with the dependent record, a single-row result is required before Rows(0)
					' is read.
					If Not relationshipItem.IsSingleRow Then Throw New CacheItemException(relationshipItem, True)

					field.AddParagraph(relationshipItem.Data.Rows(0).Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				' The free-text relationship has its own check, separate from the relationship ID,
				' so both lines can appear for one dependent.
				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.OTHERRELATIONSHIPTEXT) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37252, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.OTHERRELATIONSHIPTEXT), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				' Age is one of four fields drawn in Color.Blue; the others are lived-with and the
				' two qualifying flags at the end.
				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.DEPENDENTAGE) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=47429, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Color.Blue, Nothing, False, False)
					' The two integer fields, age and household days, are the only ones passed
					' "{0:n0}" with the fifth argument True.
					field.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.DEPENDENTAGE).Value), True, Color.Blue, "{0:n0}", True, False)
					_report.AddSection(field)
				End If

				' Yes/no answers are stored as IDs and resolved to YNANSWERNAME through YNAnswer
				' with includeNotSet False. The same lookup-and-check steps repeat for green card,
				' contribution, FTE and household.
				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.USCITIZENYNANSWERID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36755, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					' The lookup runs only inside the non-null branch, so an unset answer ID never
					' reaches YNAnswer.Get.
					Dim answerItem = RENNONOR.DataLayer.YNAnswer.Get(includeNotSet:=False, yNAnswerID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.USCITIZENYNANSWERID))
					If Not answerItem.Success Then Throw New CacheItemException(answerItem)
					If Not answerItem.IsSingleRow Then Throw New CacheItemException(answerItem, True)

					field.AddParagraph(answerItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.GREENCARDYNANSWERID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36750, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					Dim answerItem = RENNONOR.DataLayer.YNAnswer.Get(includeNotSet:=False, yNAnswerID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.GREENCARDYNANSWERID))
					If Not answerItem.Success Then Throw New CacheItemException(answerItem)
					If Not answerItem.IsSingleRow Then Throw New CacheItemException(answerItem, True)

					field.AddParagraph(answerItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.COMPOSITESOCIALSECURITYNO) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36752, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					' The stored composite number string is passed with the "{0:aaa-aa-aaaa}"
					' format string; the value itself is not reshaped here.
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.COMPOSITESOCIALSECURITYNO), True, Nothing, "{0:aaa-aa-aaaa}", False, False)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.CONTRIBUTIONYNANSWERID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36747, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					Dim answerItem = RENNONOR.DataLayer.YNAnswer.Get(includeNotSet:=False, yNAnswerID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.CONTRIBUTIONYNANSWERID))
					If Not answerItem.Success Then Throw New CacheItemException(answerItem)
					If Not answerItem.IsSingleRow Then Throw New CacheItemException(answerItem, True)

					field.AddParagraph(answerItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.FTEYNANSWERID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=36749, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					Dim answerItem = RENNONOR.DataLayer.YNAnswer.Get(includeNotSet:=False, yNAnswerID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.FTEYNANSWERID))
					If Not answerItem.Success Then Throw New CacheItemException(answerItem)
					If Not answerItem.IsSingleRow Then Throw New CacheItemException(answerItem, True)

					field.AddParagraph(answerItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				' The household answer and the household day count are checked independently, so
				' either can appear without the other.
				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.HOUSEHOLDYNANSWERID) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37637, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)

					Dim answerItem = RENNONOR.DataLayer.YNAnswer.Get(includeNotSet:=False, yNAnswerID:=dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.HOUSEHOLDYNANSWERID))
					If Not answerItem.Success Then Throw New CacheItemException(answerItem)
					If Not answerItem.IsSingleRow Then Throw New CacheItemException(answerItem, True)

					field.AddParagraph(answerItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.HOUSEHOLDDAYS) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=37636, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					' Like age, the count is converted with CStr before being passed with the
					' numeric format.
					field.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of Int32?)(TaxDependent.Fields.HOUSEHOLDDAYS).Value), True, Nothing, "{0:n0}", True, False)
					_report.AddSection(field)
				End If

				' Start and end dates are handled exactly like the birth date, and each is omitted
				' on its own when null.
				If dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.STARTDATE) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=49742, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					field.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.STARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
					_report.AddSection(field)
				End If

				If dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.ENDDATE) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=49741, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Nothing, Nothing, False, False)
					field.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of DateTime?)(TaxDependent.Fields.ENDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
					_report.AddSection(field)
				End If

				' This column already holds the answer name as a string, so unlike the other
				' yes/no fields it needs no YNAnswer lookup.
				If dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.LIVEDWITH_YNANSWERNAME) IsNot Nothing Then
					Dim field = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
					field.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=47430, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Color.Blue, Nothing, False, False)
					field.AddParagraph(dependentItem.Data.Rows(0).Field(Of String)(TaxDependent.Fields.LIVEDWITH_YNANSWERNAME), True, Color.Blue, Nothing, False, False)
					_report.AddSection(field)
				End If

				' The two qualifying-dependent flags have no null check and are always emitted for
				' every dependent that has an ID.
				Dim field2 = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
				field2.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=47431, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Color.Blue, Nothing, False, False)
				' CStr on a Boolean gives "True" or "False", so the value reads, for example,
				' "True" under the caption for caption ID 47431.
				field2.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of Boolean)(TaxDependent.Fields.ISHEADOFHOUSEHOLDQUALIFYINGDEPENDENT)), True, Color.Blue, Nothing, False, False)
				_report.AddSection(field2)

				Dim field3 = New NonBreakingTextSection(_report.PageType, alignmentH:=AlignmentH.Left)
				field3.AddParagraph(CaptionHelper.GetScreenControlCaption(captionID:=47432, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, isSpouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), False, Color.Blue, Nothing, False, False)
				field3.AddParagraph(CStr(dependentItem.Data.Rows(0).Field(Of Boolean)(TaxDependent.Fields.ISCHILDTAXCREDITQUALIFYINGDEPENDENT)), True, Color.Blue, Nothing, False, False)
				_report.AddSection(field3)

				' One spacer section ends each dependent's block, including the last one.
				_report.AddVerticalSpacerSection(1)

				' The separator line is added only when GeneralHelpers.IsNotLast reports that more
				' rows follow, so a rule divides consecutive dependents without trailing the final
				' one.
				If GeneralHelpers.IsNotLast(row) Then
					_report.AddVerticalLineSection()
				End If
			Next

		End Sub

#End Region

	End Class
End Namespace
