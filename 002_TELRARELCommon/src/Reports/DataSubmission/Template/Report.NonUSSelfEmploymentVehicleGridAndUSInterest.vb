' Appends report sections to the shared _report for one tax return, identified by _taxReturnID,
' and shows a block only when the tax return has data for it. The vehicle method checks question
' screen 136 and lists the return's vehicles. For each vehicle it loads the detail row and writes
' a caption-and-value block for every populated field. The investment method writes a bookmark and
' a heading when question set 65 has rows. The US interest method checks screen 58, reads one
' interest row and turns its answer IDs into names. Every data-layer call is checked for Success,
' and a failure throws CacheItemException, which stops the build.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Linq
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements IReport

#Region "Fields"

#End Region

#Region "Private Methods"

		''' <summary>
		''' For each listed vehicle, the output order is: owning business, vehicle name, service
		''' date, business mileage, commuting mileage, personal mileage, then a spacer and possibly
		''' a divider.
		''' </summary>
		Private Sub TaxReturn_NonUSSelfEmploymentVehicleGrid()

			' An empty result for screen 136 suppresses the whole block, including its heading. A
			' non-empty result only opens the gate, and none of its columns are read.
			Dim resultCIa = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 136, Nothing)

			If Not resultCIa.Success Then
				Throw New CacheItemException(resultCIa, False, False)
			End If

			If (resultCIa.IsEmpty) Then
				' Do nothing
			Else
				' The simple list supplies only vehicle IDs. Each vehicle's fields come from the
				' separate per-vehicle Get inside the loop.
				Dim resultCIb = RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.Get(_taxReturnID, Nothing)
				If Not resultCIb.Success Then
					Throw New CacheItemException(resultCIb, False, False)
				End If

				' The heading is written once, before the loop. If screen 136 has rows but the
				' list is empty, the report gets this heading with nothing under it.
				_report.AddTextSection("Non-US Self-Employment Vehicle Details", Nothing, AlignmentH.Left, AbstractBorderType.Single, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Bottom)

				For Each dataRow As DataRow In resultCIb.Data.Rows

					' taxSelfEmploymentVehicleID
					Dim nColTaxSelfEmploymentVehicleID = dataRow.Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle_NonUSSimpleList.Fields.TaxSelfEmploymentVehicleID)
					' A row whose vehicle ID is null is skipped completely, including its spacer
					' and divider.
					If nColTaxSelfEmploymentVehicleID.HasValue Then

						' Non-US Self-Employment Vehicle (detail)
						Dim resultRSEV = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(nColTaxSelfEmploymentVehicleID, Nothing)
						If Not resultRSEV.Success Then
							Throw New CacheItemException(resultRSEV, False, False)
						End If
						' The detail must be exactly one row. Zero or several rows throw with the
						' second flag True, which distinguishes this from the Success failure
						' above.
						If Not resultRSEV.IsSingleRow Then
							Throw New CacheItemException(resultRSEV, True, False)
						End If

						' taxSelfEmploymentID
						Dim nSEVColTaxSelfEmploymentID = resultRSEV.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.TaxSelfEmploymentID)
						' The owner block appears only when the vehicle is linked to a
						' self-employment record. The business's full name needs a second lookup
						' by that ID.
						If nSEVColTaxSelfEmploymentID.HasValue Then
							Dim nbts8 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							' The caption text is resolved from screen-control ID 46713 together
							' with the return's client, type, year, spouse and workflow fields.
							' The caption paragraph passes False and the value paragraph passes
							' True as the second argument.
							nbts8.AddParagraph(CaptionHelper.GetScreenControlCaption(46713,
									_clientID,
									_taxReturnTypeID,
									_taxYear,
									_inclSpouse_IsYes,
									_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

							' taxSelfEmploymentFullName
							Dim resultRSE = RENNONOR.DataLayer.TaxSelfEmployment.Get(nSEVColTaxSelfEmploymentID, Nothing)
							If Not resultRSE.Success Then
								Throw New CacheItemException(resultRSE, False, False)
							End If
							If Not resultRSE.IsSingleRow Then
								Throw New CacheItemException(resultRSE, True, False)
							End If

							nbts8.AddParagraph(resultRSE.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.TaxSelfEmploymentFullName), True, Nothing, Nothing, False, False)
							_report.AddSection(nbts8, SpacerType.Bottom)
						End If

						' vehicleName
						Dim vehicleName = resultRSEV.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.VehicleName)
						' String is a reference type, so this checks for Nothing instead of using
						' HasValue. An empty string still passes and produces an empty value
						' paragraph.
						If vehicleName IsNot Nothing Then
							Dim nbts9 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbts9.AddParagraph(CaptionHelper.GetScreenControlCaption(46715,
									_clientID,
									_taxReturnTypeID,
									_taxYear,
									_inclSpouse_IsYes,
									_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' This reads the same column already held in vehicleName.
							nbts9.AddParagraph(resultRSEV.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.VehicleName), True, Nothing, Nothing, False, False)

							_report.AddSection(nbts9, SpacerType.Bottom)
						End If

						' carServiceDate
						Dim nSEV_CarServiceDate = resultRSEV.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.CarServiceDate)
						If nSEV_CarServiceDate.HasValue Then
							Dim nbts10 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbts10.AddParagraph(CaptionHelper.GetScreenControlCaption(46710,
								_clientID,
								_taxReturnTypeID,
								_taxYear,
								_inclSpouse_IsYes,
								_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' The date is passed as text with the pattern {0:dd MMM yyyy} and the
							' last flag True. The mileage blocks instead use {0:n0} with the fifth
							' flag True.
							nbts10.AddParagraph(CStr(nSEV_CarServiceDate.Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
							_report.AddSection(nbts10, SpacerType.Bottom)
						End If

						' businessMileageCount
						Dim nBusinessMileageCount = resultRSEV.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.BusinessMileageCount)
						' Only a null mileage is omitted. A stored 0 has a value, so it is printed
						' as 0.
						If nBusinessMileageCount.HasValue Then
							Dim nbts11 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbts11.AddParagraph(CaptionHelper.GetScreenControlCaption(46709,
																	_clientID,
																	_taxReturnTypeID,
																	_taxYear,
																	_inclSpouse_IsYes,
																	_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' In .NET composite formatting, {0:n0} writes group separators and no
							' decimals, so 12345 becomes 12,345 under en-US culture.
							nbts11.AddParagraph(CStr(nBusinessMileageCount.Value), True, Nothing, "{0:n0}", True, False)
							_report.AddSection(nbts11, SpacerType.Bottom)
						End If

						' commutingMileageCount
						Dim nCommutingMileageCount = resultRSEV.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.CommutingMileageCount)
						If nCommutingMileageCount.HasValue Then
							Dim nbts12 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbts12.AddParagraph(CaptionHelper.GetScreenControlCaption(46711,
									_clientID,
									_taxReturnTypeID,
									_taxYear,
									_inclSpouse_IsYes,
									_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nbts12.AddParagraph(CStr(nCommutingMileageCount.Value), True, Nothing, "{0:n0}", True, False)
							_report.AddSection(nbts12, SpacerType.Bottom)
						End If

						' personalMileageCount
						Dim nPersonalMileageCount = resultRSEV.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentVehicle.Fields.PersonalMileageCount)
						If nPersonalMileageCount.HasValue Then
							Dim nbts13 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbts13.AddParagraph(CaptionHelper.GetScreenControlCaption(46712,
									_clientID,
									_taxReturnTypeID,
									_taxYear,
									_inclSpouse_IsYes,
									_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nbts13.AddParagraph(CStr(nPersonalMileageCount.Value), True, Nothing, "{0:n0}", True, False)
							_report.AddSection(nbts13, SpacerType.Bottom)
						End If

						' Every printed vehicle gets a one-unit spacer. GeneralHelpers.IsNotLast,
						' based on the row, decides whether a divider line also follows it.
						_report.AddVerticalSpacerSection(1, Nothing, False)
						If GeneralHelpers.IsNotLast(dataRow) Then
							_report.AddVerticalLineSection()
						End If
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Question set 65 is the gate. This method writes only a bookmark and a 13-point DarkGray
		''' heading, larger than the 10-point LightGray subsection headings, and it adds no body
		''' content.
		''' </summary>
		Private Sub InvestmentIncomeSection()

			Dim resultTRQSa = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(65, _taxReturnID, False, True, Nothing, Nothing)

			If Not resultTRQSa.Success Then
				Throw New CacheItemException(resultTRQSa, False, False)
			End If

			' When the question set returns no rows, neither the bookmark nor the heading is
			' added.
			If (resultTRQSa.IsEmpty) Then
				' do nothing
			Else
				_report.AddBookmarkSection("Investment Income")

				_report.AddTextSection("Investment Income", Nothing, AlignmentH.Left, AbstractBorderType.Single, True, False, 13, Color.Black, Color.DarkGray, False, False, False, 0, Nothing, SpacerType.Bottom)
			End If

		End Sub

		Private Sub TaxReturn_USInterest()

			' Screen 58 gates the block. The heading is added before the interest row is fetched,
			' so a failed or non-single-row fetch throws after the heading is already in _report.
			Dim resultCIa = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 58, Nothing)

			If Not resultCIa.Success Then
				Throw New CacheItemException(resultCIa, False, False)
			End If

			If (resultCIa.IsEmpty) Then
				' Do nothing
			Else
				_report.AddTextSection("US Bank Interest", Nothing, AlignmentH.Left, AbstractBorderType.Single, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Bottom)

				Dim resultCIb = RENNONOR.DataLayer.TaxReturn_USInterest.Get(_taxReturnID, Nothing)

				If Not resultCIb.Success Then
					Throw New CacheItemException(resultCIb, False, False)
				End If
				' The return must have exactly one US interest row. Both answer IDs are read from
				' row 0.
				If Not resultCIb.IsSingleRow Then
					Throw New CacheItemException(resultCIb, True, False)
				End If

				' US InterestYNAnswerID
				Dim nUSInterestYNAnswerID = resultCIb.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USInterest.Fields.USInterestYNAnswerID)

				' The flag records whether either answer block was written, and it controls the
				' fallback text below.
				Dim sectionAdded As Boolean = False
				' A null answer ID skips both the block and the YNAnswer lookup, so an unanswered
				' question adds nothing.
				If (nUSInterestYNAnswerID Is Nothing) Then
					' Do nothing
				Else
					Dim nbts1 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionAdded = True

					nbts1.AddParagraph(CaptionHelper.GetScreenControlCaption(36793,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' yNAnswerName
					Dim resultRYNA = RENNONOR.DataLayer.YNAnswer.Get(False,
																				nUSInterestYNAnswerID, False, Nothing)

					' The stored ID is converted to its display name by the YNAnswer lookup just
					' above. That lookup must also return exactly one row.
					If Not resultRYNA.Success Then
						Throw New CacheItemException(resultRYNA, False, False)
					End If
					If Not resultRYNA.IsSingleRow Then
						Throw New CacheItemException(resultRYNA, True, False)
					End If

					' yNAnswerName
					Dim yNAnswerName = resultRYNA.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNAnswerName)
					nbts1.AddParagraph(yNAnswerName, True, Nothing, Nothing, False, False)

					_report.AddSection(nbts1, SpacerType.Bottom)
				End If

				' US Form1099AnswerTypeID
				Dim nUSForm1099AnswerTypeID = resultCIb.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USInterest.Fields.USInterestForm1099AnswerTypeID)
				' This follows the same pattern as the yes/no answer: a non-null ID sets the flag,
				' gets caption 46067, and is converted to a name through a single-row
				' Form1099AnswerType lookup.
				If (nUSForm1099AnswerTypeID IsNot Nothing) Then
					Dim nbts2 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
					sectionAdded = True

					nbts2.AddParagraph(CaptionHelper.GetScreenControlCaption(46067,
						_clientID,
						_taxReturnTypeID,
						_taxYear,
						_inclSpouse_IsYes,
						_workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

					' form1099AnswerName
					Dim resultRFATa = RENNONOR.DataLayer.Form1099AnswerType.Get(nUSForm1099AnswerTypeID, Nothing)
					If Not resultRFATa.Success Then
						Throw New CacheItemException(resultRFATa, False, False)
					End If
					If Not resultRFATa.IsSingleRow Then
						Throw New CacheItemException(resultRFATa, True, False)
					End If

					' form1099AnswerName
					Dim form1099AnswerName = resultRFATa.Data.Rows(0).Field(Of String)(DAL.Silos.Form1099AnswerType.Fields.Form1099AnswerName)
					nbts2.AddParagraph(form1099AnswerName, True, Nothing, Nothing, False, False)

					_report.AddSection(nbts2, SpacerType.Bottom)
				End If

				' The view-cell caption 33852 is always written here, after any answer blocks and
				' before the fallback, whether or not an answer was present.
				_report.AddTextSection(CaptionHelper.GetViewCellCaption(33852, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.Single, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Bottom)

				' For example, if both answer IDs are null, sectionAdded stays False and the
				' output is: heading, caption 33852, "No answers provided", spacer.
				If (sectionAdded = False) Then
					_report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.Single, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Bottom)
				End If
				' The trailing spacer is added in both cases.
				_report.AddVerticalSpacerSection(1, Nothing, False)
			End If
		End Sub

#End Region

	End Class
End Namespace
