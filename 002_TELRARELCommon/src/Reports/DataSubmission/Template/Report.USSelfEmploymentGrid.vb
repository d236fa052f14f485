' Builds the US self-employment part of a tax return data-submission report as one piece of the
' partial Report class, appending sections to the shared _report in a fixed order. It first checks
' that the return has data for question screen 129. It then loads the return's self-employment
' list and, for each listed record, fetches the full record and adds one caption-and-value section
' per filled-in field. Fields stored as IDs are turned into display names through further
' data-layer lookups before they are added. Any failed or non-single-row lookup throws a
' CacheItemException, so one bad record stops the whole report rather than leaving a gap.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Enums
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures
Imports TELRAREL.Common.BusinessRules
Imports TELRAREL.Common.Classes.Process
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Extensions.Procedures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template


	Partial Public Class Report
		Implements IReport

		''' <summary>
		''' Reads _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and
		''' _workflowTypeID from the class, so these must be set before it runs. It returns nothing
		''' and only appends to _report, so calling it twice appends the whole block twice.
		''' </summary>
		Private Sub TaxReturn_USSelfEmploymentGrid()
			' The screen lookup acts as a gate. A failed fetch throws, while a successful but
			' empty result skips everything below, so no heading is printed for a return with no
			' data on that screen.
			Dim questionScreen = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(tid:=_taxReturnID, screenID:=129)
			If Not questionScreen.Success Then Throw New CacheItemException(CacheItem:=questionScreen)
			If Not questionScreen.IsEmpty
				' The list only supplies record IDs; every displayed value comes from the
				' per-record fetch inside the loop.
				Dim ciTaxReturn_USSelfEmploymentGrid = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(tid:=_taxReturnID)
				If Not ciTaxReturn_USSelfEmploymentGrid.Success Then Throw New CacheItemException(CacheItem:=ciTaxReturn_USSelfEmploymentGrid)
				' The heading is added as soon as the list loads, even when it holds no rows, so
				' an empty list yields a heading with nothing under it.
				_report.AddTextSection(text:="US Self-Employment Income Details", boldText:=True, fontSize:=10, colorOfText:=Color.Black, colorOfBackground:=Color.LightGray)

				' Records are printed in the order the list returns its rows.
				For Each rowTaxReturn_USSelfEmploymentGrid As DataRow In ciTaxReturn_USSelfEmploymentGrid.Data.Rows
					' Rows with a null ID are skipped entirely, including the spacer and divider
					' at the end of this block.
					If rowTaxReturn_USSelfEmploymentGrid.Field(Of Integer?)(TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID) IsNot Nothing
						Dim prTaxSelfEmployment = RENNONOR.DataLayer.TaxSelfEmployment.Get(rowTaxReturn_USSelfEmploymentGrid.Field(Of Integer?)(TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID))
						If Not prTaxSelfEmployment.Success Then Throw New CacheItemException(CacheItem:=prTaxSelfEmployment)
						' Zero or several matching records count as an error, which is why Rows(0)
						' is read without further checks below.
						If Not prTaxSelfEmployment.IsSingleRow Then Throw New CacheItemException(prTaxSelfEmployment, True)

						' Each block below follows one pattern: skip the field if its column is
						' null; otherwise build a section whose first paragraph is the caption,
						' added without space, and whose second is the value, added with space;
						' then append it. Reordering the blocks reorders the printed fields.
						If prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME) IsNot Nothing
							Dim ntsBUSINESSNAME = New NonBreakingTextSection(_report.PageType)
							' Caption text comes from CaptionHelper, keyed by the caption number
							' plus client, return type, tax year, spouse flag and workflow type,
							' so one key can print different wording in different contexts.
							ntsBUSINESSNAME.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46850, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							ntsBUSINESSNAME.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME), addspace:=True)
							_report.AddSection(section:=ntsBUSINESSNAME)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID) IsNot Nothing
							Dim ntsBUSINESSACTIVITYAREA = New NonBreakingTextSection(_report.PageType)
							ntsBUSINESSACTIVITYAREA.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=49879, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)

							' The stored value is an ID. The area's name is fetched separately and
							' must match exactly one row, otherwise the report build aborts.
							Dim crBUSINESSACTIVITYAREA = RENNONOR.DataLayer.BusinessActivityArea.Get(bid:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID))
							If Not crBUSINESSACTIVITYAREA.Success Then Throw New CacheItemException(cacheitem:=crBUSINESSACTIVITYAREA)
							If Not crBUSINESSACTIVITYAREA.IsSingleRow Then Throw New CacheItemException(crBUSINESSACTIVITYAREA, True)
							ntsBUSINESSACTIVITYAREA.AddParagraph(text:=crBUSINESSACTIVITYAREA.Data.Rows(0).Field(Of String)(BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME), addspace:=True)
							_report.AddSection(section:=ntsBUSINESSACTIVITYAREA)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.BUSINESSACTIVITYCODE) IsNot Nothing
							Dim ntsBUSINESSACTIVITYCODE = New NonBreakingTextSection(_report.PageType)
							' This is the only field whose caption and value are both printed in
							' blue.
							ntsBUSINESSACTIVITYCODE.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=52141, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False, textcolor:=Color.Blue)
							ntsBUSINESSACTIVITYCODE.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.BUSINESSACTIVITYCODE), addspace:=True, textcolor:=Color.Blue)
							_report.AddSection(section:=ntsBUSINESSACTIVITYCODE)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYID) IsNot Nothing
							Dim ntsBUSINESSACTIVITY = New NonBreakingTextSection(_report.PageType)
							ntsBUSINESSACTIVITY.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=49729, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)

							' Resolved from ID to name in the same way as the area, with ctid
							' passed as Nothing.
							Dim crBUSINESSACTIVITY = RENNONOR.DataLayer.BusinessActivity.Get(bid:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYID), ctid:=Nothing)
							If Not crBUSINESSACTIVITY.Success Then Throw New CacheItemException(cacheitem:=crBUSINESSACTIVITY)
							If Not crBUSINESSACTIVITY.IsSingleRow Then Throw New CacheItemException(crBUSINESSACTIVITY, True)
							ntsBUSINESSACTIVITY.AddParagraph(text:=crBUSINESSACTIVITY.Data.Rows(0).Field(Of String)(BusinessActivity.Fields.BUSINESSACTIVITYNAME), addspace:=True)
							_report.AddSection(section:=ntsBUSINESSACTIVITY)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME) IsNot Nothing
							Dim ntsOTHERBUSACT = New NonBreakingTextSection(_report.PageType)
							ntsOTHERBUSACT.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46852, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							ntsOTHERBUSACT.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME), addspace:=True)
							_report.AddSection(section:=ntsOTHERBUSACT)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.TSJTYPEID) IsNot Nothing
							Dim ntsTSJTYPE = New NonBreakingTextSection(_report.PageType)
							ntsTSJTYPE.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46862, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)

							' Resolved in the same way. suppressErrors is passed as False, and an
							' unsuccessful result still throws on the next line.
							Dim crTSJTYPE = RENNONOR.DataLayer.TSJType.Get(tid:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.TSJTYPEID), suppressErrors:=False)
							If Not crTSJTYPE.Success Then Throw New CacheItemException(cacheitem:=crTSJTYPE)
							If Not crTSJTYPE.IsSingleRow Then Throw New CacheItemException(crTSJTYPE, True)
							ntsTSJTYPE.AddParagraph(text:=crTSJTYPE.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), addspace:=True)
							_report.AddSection(section:=ntsTSJTYPE)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.INCOME) IsNot Nothing
							Dim ntsTaxReturn_USSelfEmploymentGrid__INCOME = New NonBreakingTextSection(_report.PageType)
							ntsTaxReturn_USSelfEmploymentGrid__INCOME.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46855, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' Calling .Value cannot throw here because of the null check above.
							' With this format 1234.5 prints as 1,234.50 and 0.4 as 0.40, because
							' the 0 before the decimal point forces a leading digit. Separators
							' follow the current culture.
							ntsTaxReturn_USSelfEmploymentGrid__INCOME.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.INCOME).Value, addspace:=True, numberformat:="{0:###,0.00}", treatAsNumeric:=True)
							_report.AddSection(section:=ntsTaxReturn_USSelfEmploymentGrid__INCOME)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD) IsNot Nothing
							Dim ntsPRIORYEARINCOMEUSD = New NonBreakingTextSection(_report.PageType)
							ntsPRIORYEARINCOMEUSD.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=49876, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' Uses the same format as income, so 98765 prints as 98,765.00.
							ntsPRIORYEARINCOMEUSD.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD).Value, addspace:=True, numberformat:="{0:###,0.00}", treatAsNumeric:=True)
							_report.AddSection(section:=ntsPRIORYEARINCOMEUSD)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.EXPENSEYNANSWERID) IsNot Nothing
							Dim ntsEXPENSEYNANSWER = New NonBreakingTextSection(_report.PageType)
							ntsEXPENSEYNANSWER.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46870, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)

							' The expense answer and the home-use answer both go through YNAnswer
							' with activeIDOnly passed as False, so the two resolve alike. The
							' single-row check still applies.
							Dim crEXPENSEYNANSWER = RENNONOR.DataLayer.YNAnswer.Get(suppressErrors:=False, ynaid:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.EXPENSEYNANSWERID), activeIDOnly:=False)
							If Not crEXPENSEYNANSWER.Success Then Throw New CacheItemException(cacheitem:=crEXPENSEYNANSWER)
							If Not crEXPENSEYNANSWER.IsSingleRow Then Throw New CacheItemException(crEXPENSEYNANSWER, True)
							ntsEXPENSEYNANSWER.AddParagraph(text:=crEXPENSEYNANSWER.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), addspace:=True)
							_report.AddSection(section:=ntsEXPENSEYNANSWER)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Date?)(TaxSelfEmployment.Fields.STARTDATE) IsNot Nothing
							Dim ntsSTARTDATE = New NonBreakingTextSection(_report.PageType)
							ntsSTARTDATE.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46859, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' The format gives a two-digit day, an abbreviated month name and a
							' four-digit year. Month names follow the current culture.
							ntsSTARTDATE.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of Date?)(TaxSelfEmployment.Fields.STARTDATE).Value, addspace:=True, numberformat:="{0:dd MMM yyyy}", addpaddingmonthandday:=True)
							_report.AddSection(section:=ntsSTARTDATE)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.FULLADDRESS) IsNot Nothing
							Dim ntsFULLADDRESS = New NonBreakingTextSection(_report.PageType)
							ntsFULLADDRESS.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46864, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' The address is printed as the one stored string, with no splitting
							' or reformatting.
							ntsFULLADDRESS.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.FULLADDRESS), addspace:=True)
							_report.AddSection(section:=ntsFULLADDRESS)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.USEDHOMEYNANSWERID) IsNot Nothing
							Dim ntsUSEDHOMEYNANSWER = New NonBreakingTextSection(_report.PageType)
							ntsUSEDHOMEYNANSWER.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46863, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)

							' Same lookup and checks as the expense answer, only with the home-use
							' ID.
							Dim crUSEDHOMEYNANSWER = RENNONOR.DataLayer.YNAnswer.Get(suppressErrors:=False, ynaid:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.USEDHOMEYNANSWERID), activeIDOnly:=False)
							If Not crUSEDHOMEYNANSWER.Success Then Throw New CacheItemException(cacheitem:=crUSEDHOMEYNANSWER)
							If Not crUSEDHOMEYNANSWER.IsSingleRow Then Throw New CacheItemException(crUSEDHOMEYNANSWER, True)
							ntsUSEDHOMEYNANSWER.AddParagraph(text:=crUSEDHOMEYNANSWER.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), addspace:=True)
							_report.AddSection(section:=ntsUSEDHOMEYNANSWER)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.HOMESQFT) IsNot Nothing
							Dim ntsHOMESQFT = New NonBreakingTextSection(_report.PageType)
							ntsHOMESQFT.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46854, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' {0:n0} gives group separators and no decimals, so 1500 prints as
							' 1,500 under a culture that groups with commas.
							ntsHOMESQFT.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.HOMESQFT).Value, addspace:=True, numberformat:="{0:n0}", treatAsNumeric:=True)
							_report.AddSection(section:=ntsHOMESQFT)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSSQFT) IsNot Nothing
							Dim ntsBUSINESSSQFT = New NonBreakingTextSection(_report.PageType)
							ntsBUSINESSSQFT.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46851, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' Same format as the home area. Both areas are printed as stored;
							' nothing here relates one to the other.
							ntsBUSINESSSQFT.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSSQFT).Value, addspace:=True, numberformat:="{0:n0}", treatAsNumeric:=True)
							_report.AddSection(section:=ntsBUSINESSSQFT)
						End If
						If prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.NOTES) IsNot Nothing
							Dim ntsTaxReturn_USSelfEmploymentGridNOTES = New NonBreakingTextSection(_report.PageType)
							ntsTaxReturn_USSelfEmploymentGridNOTES.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(captionkey:=46858, clientid:=_clientID, taxreturntypeid:=_taxReturnTypeID, taxyear:=_taxYear, spouse:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), addspace:=False)
							' Notes are printed as stored, with no length limit applied here.
							ntsTaxReturn_USSelfEmploymentGridNOTES.AddParagraph(text:=prTaxSelfEmployment.Data.Rows(0).Field(Of String)(TaxSelfEmployment.Fields.NOTES), addspace:=True)
							_report.AddSection(section:=ntsTaxReturn_USSelfEmploymentGridNOTES)
						End If
						' Every record that had an ID gets this spacer, whether or not any of its
						' fields were printed.
						_report.AddVerticalSpacerSection(addthispagecount:=1)
						' IsNotLast is checked against the list row, not the fetched record. A
						' divider therefore goes between records but not after the final row of
						' the list.
						If rowTaxReturn_USSelfEmploymentGrid.IsNotLast Then
							_report.AddVerticalLineSection()
						End If
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
