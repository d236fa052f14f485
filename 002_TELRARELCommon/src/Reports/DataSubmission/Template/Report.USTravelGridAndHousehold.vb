' Builds two report blocks, US trip details and household outside US, by appending sections to the
' shared _report for the tax return in _taxReturnID. Each routine first loads a question screen
' record and returns without output when it is empty. It then fetches the detail rows and adds a
' caption and value pair for each populated field. Captions come from CaptionHelper using the
' shared client, return type, year, spouse and workflow fields. Any failed fetch throws
' CacheItemException, and lookups that must return exactly one row throw it with True when they do
' not.
Imports System.Drawing
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements IReport

#Region "Fields"

#End Region

#Region " Travel * Travel * Travel * Travel * Travel * Travel * Travel * Travel * Travel "

		''' <summary>
		''' Writes one block per trip row. Fields that are null are skipped, so a trip only shows
		''' the values that were entered.
		''' </summary>
		Private Sub TaxReturn_USTravelGrid()
			Dim s = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 6)
			If Not s.Success Then Throw New CacheItemException(s)

			' An empty screen record leaves the report untouched: no heading and no trip lookup.
			If s.IsEmpty Then Exit Sub

			Dim c = Helpers.RENNONOR.DataLayer.TaxTrip_List.Get(_taxReturnID)
			If Not c.Success Then Throw New CacheItemException(c)

			' The heading is added before the loop, so it appears even when the trip list has no
			' rows.
			_report.AddTextSection("US Trip Details", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False, 0)

			For Each r As DataRow In c.Data.Rows

				' Rows without a trip id are skipped entirely, with no spacer and no separator
				' line.
				If r.Field(Of Integer?)(DAL.Silos.TaxTrip_List.Fields.TAXTRIPID).HasValue Then

					Dim tr = Helpers.RENNONOR.DataLayer.TaxTrip.Get(r.Field(Of Integer?)(DAL.Silos.TaxTrip_List.Fields.TAXTRIPID))
					If Not tr.Success Then Throw New CacheItemException(tr)
					' The single-row check makes the Rows(0) reads below safe. Zero or several
					' rows throw instead.
					If Not tr.IsSingleRow Then Throw New CacheItemException(tr, True)

					If tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.TSJTYPEID).HasValue Then

						' Each pair goes into its own section, with the caption paragraph added
						' before the value paragraph.
						Dim nbs0 As New NonBreakingTextSection(_report.PageType)
						nbs0.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44618, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

						' The trip stores only the type id, so a second lookup turns it into the
						' display name.
						Dim typ = Helpers.RENNONOR.DataLayer.TSJType.Get(tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.TSJTYPEID))
						If Not typ.Success Then Throw New CacheItemException(typ)
						If Not typ.IsSingleRow Then Throw New CacheItemException(typ, True)

						nbs0.AddParagraph(typ.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)

						_report.AddSection(nbs0)

					End If

					If tr.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxTrip.Fields.ARRIVALDATE).HasValue Then

						Dim nbs1 As New NonBreakingTextSection(_report.PageType)
						nbs1.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37099, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
						nbs1.AddParagraph(tr.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxTrip.Fields.ARRIVALDATE).Value, True, , "{0:dd MMM yyyy}", False, True)

						_report.AddSection(nbs1)

					End If

					If tr.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxTrip.Fields.DEPARTUREDATE).HasValue Then

						Dim nbs2 As New NonBreakingTextSection(_report.PageType)
						nbs2.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37100, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
						nbs2.AddParagraph(tr.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxTrip.Fields.DEPARTUREDATE).Value, True, , "{0:dd MMM yyyy}", False, True)

						_report.AddSection(nbs2)

					End If

					If tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.WORKINGDAYS).HasValue Then

						Dim nbs3 As New NonBreakingTextSection(_report.PageType)
						nbs3.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37103, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
						' "{0:n0}" prints a whole number with group separators and no decimals.
						' For example, 1234 becomes "1,234" under an en-US culture.
						nbs3.AddParagraph(tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.WORKINGDAYS).Value, True, , "{0:n0}", True, False)

						_report.AddSection(nbs3)

					End If

					If tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.USDAYS).HasValue Then

						Dim nbs4 As New NonBreakingTextSection(_report.PageType)
						' Only the US days pair is drawn in blue. Both the caption and the value
						' take the colour.
						nbs4.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47490, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)
						nbs4.AddParagraph(tr.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxTrip.Fields.USDAYS).Value, True, Color.Blue, "{0:n0}", True, False)

						_report.AddSection(nbs4)

					End If

					' A spacer follows every trip that had an id.
					_report.AddVerticalSpacerSection(1)

					' The separator line is added only when the helper reports that this row is
					' not the last one.
					If Helpers.GeneralHelpers.IsNotLast(r) Then _report.AddVerticalLineSection()

				End If

			Next r

		End Sub

#End Region

#Region " Household Outside US "

		''' <summary>
		''' Writes the household block from a single household row. When no answer is recorded, a
		''' placeholder appears instead.
		''' </summary>
		Private Sub TaxReturn_Household()
			Dim s = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 15)
			If Not s.Success Then Throw New CacheItemException(s)

			If s.IsEmpty Then Exit Sub

			' The heading is added before the household row is fetched. A failed fetch therefore
			' throws after the heading is already in _report.
			_report.AddTextSection("Household Outside US", , , , True, False, 10, Color.Black, Color.LightGray, False, False, False, 0)

			Dim c = Helpers.RENNONOR.DataLayer.TaxReturn_Household.Get(_taxReturnID)
			If Not c.Success Then Throw New CacheItemException(c)
			If Not c.IsSingleRow Then Throw New CacheItemException(c, True)

			' hasData stays False unless an answer id is present.
			Dim hasData As Boolean

			If c.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Household.Fields.HOUSEHOLDYNANSWERID).HasValue Then

				hasData = True

				Dim nbs As New NonBreakingTextSection(_report.PageType)
				nbs.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36865, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

				' The stored answer id is resolved to its display name.
				Dim yna = Helpers.RENNONOR.DataLayer.YNAnswer.Get(, c.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Household.Fields.HOUSEHOLDYNANSWERID))
				If Not yna.Success Then Throw New CacheItemException(yna)
				If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True)

				nbs.AddParagraph(yna.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

				_report.AddSection(nbs)

			End If

			' Both captions are added whether or not an answer exists.
			_report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(34160, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , False, False, 10, Nothing, Nothing, True, False, False, 0)
			_report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(35013, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , False, False, 10, Nothing, Nothing, True, False, False, 0)

			If Not hasData Then
				' The placeholder text appears only when hasData stayed False.
				_report.AddTextSection("No answers provided", , , , False, False, Nothing, Nothing, Nothing, False, False, False, 0)
			End If

			_report.AddVerticalSpacerSection(1)

		End Sub

#End Region

	End Class
End Namespace
