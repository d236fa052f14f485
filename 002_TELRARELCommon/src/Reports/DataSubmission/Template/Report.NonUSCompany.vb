' Adds the non-US company ownership part of a data submission report for the current tax return.
' The part is written only when the question-screen lookup for the return has data. It then reads
' a single ownership row and, for each field that holds a value, adds a block with a screen
' caption and the answer text. Stored answer IDs are turned into display text through the yes/no
' answer and company family percent lookups. A local flag records whether any block was written,
' so that an empty row still produces a placeholder line under the heading.
Imports System.Drawing
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region "TaxReturn_NonUSCompany"
    ''' <summary>
    ''' Builds the section from shared Report state: _report as the output document, and _clientID,
    ''' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID for caption lookup. Any
    ''' failed lookup throws CacheItemException. So does any lookup that must return exactly one row
    ''' and returns some other count, which stops the report instead of leaving a gap.
    ''' </summary>
    Private Sub TaxReturn_NonUSCompany()
        Dim taxReturnID As Integer? = _taxReturnID
        ' The question-screen lookup for this return acts as the gate. A successful lookup with no
        ' data skips the heading, every answer block and the trailing spacer.
        Dim taxReturn_QuestionScreenResponse As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, taxReturnID, 25, Nothing)
        If Not taxReturn_QuestionScreenResponse.Success Then Throw New CacheItemException(taxReturn_QuestionScreenResponse, False, False)

        If Not taxReturn_QuestionScreenResponse.IsEmpty Then
            ' The heading is added before any field is read, so it appears even when every answer
            ' turns out empty. In that case the placeholder further down fills the section.
            _report.AddTextSection("Non-US Company Ownership", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, spacerType:=SpacerType.Blank)

            Dim taxReturn_NonUSCompanyResponse As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSCompany.Get(taxReturnID, Nothing)
            If Not taxReturn_NonUSCompanyResponse.Success Then Throw New CacheItemException(taxReturn_NonUSCompanyResponse, False, False)
            ' The ownership data must be exactly one row. Zero or several rows throw here, which
            ' is why every read below can go straight to Rows(0).
            If Not taxReturn_NonUSCompanyResponse.IsSingleRow Then Throw New CacheItemException(taxReturn_NonUSCompanyResponse, True, False)

            ' Set to True by each block that gets added, and checked once at the end. The name has
            ' nothing to do with asynchronous code.
            Dim await As Boolean = False

            ' Field(Of Integer?) gives Nothing for a database null, so a question the user never
            ' answered adds no block at all.
            Dim NONUSCOMPANYYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYYNANSWERID)
            If NONUSCOMPANYYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                ' The caption text is resolved from the screen control ID together with client,
                ' return type, tax year, spouse inclusion and workflow. The same control can
                ' therefore print different labels for different returns.
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(36882, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                ' Turns the stored answer ID into its display name. A missing or duplicated answer
                ' record throws instead of printing an empty value.
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANYYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' Notes are printed as stored, with no lookup. Only a database null is skipped: an
            ' empty string is not Nothing, so it still adds a caption followed by an empty
            ' paragraph and sets the flag.
            Dim NONUSCOMPANYNOTES As String = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYNOTES)
            If NONUSCOMPANYNOTES IsNot Nothing Then
                Dim notes As New NonBreakingTextSection(_report.PageType)
                await = True
                notes.AddParagraph(CaptionHelper.GetScreenControlCaption(36881, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                notes.AddParagraph(NONUSCOMPANYNOTES, True, Nothing, Nothing, False, False)

                _report.AddSection(notes)
            End If

            ' The same caption-plus-answer pattern follows for each remaining field. Blocks appear
            ' in the order of this code, not in the order of their control IDs; for example, 44580
            ' prints before 44579.
            Dim NONUSCOMPANY50PERCENTYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANY50PERCENTYNANSWERID)
            If NONUSCOMPANY50PERCENTYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44580, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANY50PERCENTYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            Dim NONUSCOMPANY10PERCENTYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANY10PERCENTYNANSWERID)
            If NONUSCOMPANY10PERCENTYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44579, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANY10PERCENTYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' Same yes/no pattern as above, for the acquired-this-year answer of the company
            ' itself.
            Dim NONUSCOMPANYACQUIREDTHISYEARYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYACQUIREDTHISYEARYNANSWERID)
            If NONUSCOMPANYACQUIREDTHISYEARYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44581, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANYACQUIREDTHISYEARYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' The family questions follow: a yes/no answer, then a percentage, then an
            ' acquired-this-year answer. Each is independent, so any mix of them can appear.
            Dim NONUSCOMPANYFAMILYYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYYNANSWERID)
            If NONUSCOMPANYFAMILYYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44584, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANYFAMILYYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' Unlike its neighbours, this ID refers to the company family percent table rather
            ' than a yes/no answer. It has its own lookup and prints the percent name text.
            Dim NONUSCOMPANYFAMILYPERCENTID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYPERCENTID)
            If NONUSCOMPANYFAMILYPERCENTID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44583, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim companyFamilyPercentResponse As CacheItem = RENNONOR.DataLayer.CompanyFamilyPercent.Get(NONUSCOMPANYFAMILYPERCENTID, Nothing)
                If Not companyFamilyPercentResponse.Success Then Throw New CacheItemException(companyFamilyPercentResponse, False, False)
                ' As with the yes/no lookups, the referenced percent record must exist exactly
                ' once, otherwise the report fails here.
                If Not companyFamilyPercentResponse.IsSingleRow Then Throw New CacheItemException(companyFamilyPercentResponse, True, False)
                answer.AddParagraph(companyFamilyPercentResponse.Data.Rows(0).Field(Of String)(CompanyFamilyPercent.Fields.PERCENTNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            Dim NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID)
            If NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(44582, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' The questionnaire answer is the last block and uses the same yes/no resolution.
            Dim NONUSCOMPANYQUESTIONNAIREYNANSWERID As Integer? = taxReturn_NonUSCompanyResponse.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYQUESTIONNAIREYNANSWERID)
            If NONUSCOMPANYQUESTIONNAIREYNANSWERID.HasValue Then
                Dim answer As New NonBreakingTextSection(_report.PageType)
                await = True
                answer.AddParagraph(CaptionHelper.GetScreenControlCaption(49749, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                Dim ynAnswerResponse As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, NONUSCOMPANYQUESTIONNAIREYNANSWERID, False, Nothing)
                If Not ynAnswerResponse.Success Then Throw New CacheItemException(ynAnswerResponse, False, False)
                If Not ynAnswerResponse.IsSingleRow Then Throw New CacheItemException(ynAnswerResponse, True, False)
                answer.AddParagraph(ynAnswerResponse.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(answer)
            End If

            ' Example: if all eight fields are null, no block is added, the flag stays False and
            ' "No answers provided" is printed under the heading. If only the notes are filled in,
            ' one block is added and no placeholder appears.
            If Not await Then
                _report.AddTextSection("No answers provided")
            End If

            ' The one-unit spacer separates this section from whatever follows. It is added
            ' whenever the heading was added, answers or not, and never when the gate skipped the
            ' section.
            _report.AddVerticalSpacerSection(1, Nothing, False)
        End If
    End Sub

#End Region

End Class
End Namespace
