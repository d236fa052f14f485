' Builds the "Personal Details" part of a tax return data submission report for the client. It
' first queries the question screen for the return and does nothing more if that query returns no
' rows. Otherwise it loads the single client row. For each filled-in field it appends a bordered,
' non-breaking section holding a caption and then the value. Captions come from CaptionHelper,
' using the class-wide client, return type, tax year, spouse and workflow values. Id fields are
' turned into display text by further lookups, and any failed lookup, or one that does not return
' exactly one row, throws CacheItemException.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

	Partial Public Class Report
		Implements IReport

#Region " Class-Wide Variables "

#End Region

		''' <summary>
		''' Appends to _report, so it must run at the point in the report where the client's
		''' personal details belong; it returns nothing and reports errors only by throwing.
		''' </summary>
		Private Sub TaxReturn_Client()
			' A failed lookup throws, while an empty but successful one makes the method add
			' nothing at all to the report.
			Dim CI_QuestionScreen As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 1, Nothing)
			If Not CI_QuestionScreen.Success Then
				Throw New CacheItemException(CI_QuestionScreen)
			ElseIf Not CI_QuestionScreen.IsEmpty Then
				' The heading is added before any field is inspected, so it appears even when
				' every field turns out blank and only the fallback text follows.
				_report.AddTextSection("Personal Details", , , , True, , 10, Color.Black, Color.LightGray)
				Dim CI_TaxRet_Cln As CacheItem = RENNONOR.DataLayer.TaxReturn_Client.Get(_taxReturnID, Nothing)
				If Not CI_TaxRet_Cln.Success Then
					Throw New CacheItemException(CI_TaxRet_Cln)
				ElseIf Not CI_TaxRet_Cln.IsSingleRow Then
					Throw New CacheItemException(CI_TaxRet_Cln, True)
				End If
				' Starts False, and each block that adds a field sets it True, so it ends True
				' only if at least one field was written.
				Dim AnyBodyAtAll As Boolean
				' The test is only against Nothing, so an empty string still produces a section
				' with a blank value.
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.FirstName)) Is Nothing Then
					Dim nbtsFirstName As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					' The number is a screen control caption id; each field block uses its own id
					' with the same context arguments, so changing one field's caption means
					' changing only its id.
					nbtsFirstName.AddParagraph(CaptionHelper.GetScreenControlCaption(36267, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsFirstName.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.FirstName))
					_report.AddSection(nbtsFirstName)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.MiddleName)) Is Nothing Then
					Dim nbtsMiddleName As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsMiddleName.AddParagraph(CaptionHelper.GetScreenControlCaption(36276, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsMiddleName.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.MiddleName))
					_report.AddSection(nbtsMiddleName)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.LastName)) Is Nothing Then
					Dim nbtsLastName As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsLastName.AddParagraph(CaptionHelper.GetScreenControlCaption(36271, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsLastName.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.LastName))
					_report.AddSection(nbtsLastName)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.EmailAddress)) Is Nothing Then
					Dim nbtsEmailAddress As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsEmailAddress.AddParagraph(CaptionHelper.GetScreenControlCaption(52641, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsEmailAddress.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.EmailAddress))
					_report.AddSection(nbtsEmailAddress)
				End If
				' Nullable id fields are tested with HasValue instead of Nothing, because Field(Of
				' Integer?) returns an empty nullable for a database null.
				If CI_TaxRet_Cln.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.PhoneCodeCountryId).HasValue Then
					Dim nbtsPhoneCodeCountry As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsPhoneCodeCountry.AddParagraph(CaptionHelper.GetScreenControlCaption(53322, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					' The stored value is only a country id, so a second lookup turns it into the
					' phone code text that is shown; that lookup must also return exactly one row
					' or it throws.
					Dim CI_PhoneCode As CacheItem = RENNONOR.DataLayer.Country_PhoneCode.Get(CI_TaxRet_Cln.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.PhoneCodeCountryId), Nothing)
					If Not CI_PhoneCode.Success Then
						Throw New CacheItemException(CI_PhoneCode)
					ElseIf Not CI_PhoneCode.IsSingleRow Then
						Throw New CacheItemException(CI_PhoneCode, True)
					End If
					nbtsPhoneCodeCountry.AddParagraph(CI_PhoneCode.Data.Rows(0).Field(Of String)(DAL.Silos.Country_PhoneCode.Fields.DisplayPhoneCode))
					_report.AddSection(nbtsPhoneCodeCountry)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.PhoneNo)) Is Nothing Then
					Dim nbtsPhoneNo As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsPhoneNo.AddParagraph(CaptionHelper.GetScreenControlCaption(53323, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsPhoneNo.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.PhoneNo))
					_report.AddSection(nbtsPhoneNo)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.CompositeSocialSecurityNo)) Is Nothing Then
					Dim nbtsSSN As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsSSN.AddParagraph(CaptionHelper.GetScreenControlCaption(44230, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					' Unlike the other text fields, the value goes in with a format pattern in
					' AddParagraph's fourth argument.
					nbtsSSN.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.CompositeSocialSecurityNo), , , "{0:aaa-aa-aaaa}")
					_report.AddSection(nbtsSSN)
				End If
				If CI_TaxRet_Cln.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.SexId).HasValue Then
					Dim nbtsSex As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsSex.AddParagraph(CaptionHelper.GetScreenControlCaption(36285, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					' Like the phone code country, the sex id is resolved through its own lookup,
					' and only SexName from the single returned row is printed.
					Dim CI_Sex As CacheItem = RENNONOR.DataLayer.Sex.Get(CI_TaxRet_Cln.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Client.Fields.SexId), Nothing)
					If Not CI_Sex.Success Then
						Throw New CacheItemException(CI_Sex)
					ElseIf Not CI_Sex.IsSingleRow Then
						Throw New CacheItemException(CI_Sex, True)
					End If
					nbtsSex.AddParagraph(CI_Sex.Data.Rows(0).Field(Of String)(DAL.Silos.Sex.Fields.SexName))
					_report.AddSection(nbtsSex)
				End If
				If CI_TaxRet_Cln.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_Client.Fields.BirthDate).HasValue Then
					Dim nbtsBirthDate As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsBirthDate.AddParagraph(CaptionHelper.GetScreenControlCaption(36262, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					' The date is turned into a string with CStr before being passed, together
					' with the date format pattern and a True flag in the sixth argument.
					nbtsBirthDate.AddParagraph(CStr(CI_TaxRet_Cln.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_Client.Fields.BirthDate).Value), , , "{0:dd MMM yyyy}", , True)
					_report.AddSection(nbtsBirthDate)
				End If
				If Not (CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.Occupation)) Is Nothing Then
					Dim nbtsOccupation As New NonBreakingTextSection(_report.PageType, AlignmentH.Center, AbstractBorderType.GRID)
					AnyBodyAtAll = True
					nbtsOccupation.AddParagraph(CaptionHelper.GetScreenControlCaption(36281, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
					nbtsOccupation.AddParagraph(CI_TaxRet_Cln.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_Client.Fields.Occupation))
					_report.AddSection(nbtsOccupation)
				End If
				' The fallback text appears under the heading only when none of the ten field
				' checks found a value.
				If Not AnyBodyAtAll Then _report.AddTextSection("No answers provided")
				' The spacer is added whether or not any answers were written, but only when the
				' question screen had rows.
				_report.AddVerticalSpacerSection(1)
			End If
		End Sub

	End Class

End Namespace
