' Builds the non-US company ownership part of a data submission report, plus the heading of a
' trust ownership part, by reading cached data-layer items for the current tax return and
' appending sections to _report. For each company listed on the return, the company record is
' loaded and each non-null field becomes its own captioned, non-breaking section. Fields that hold
' foreign keys are turned into display names through further lookups. Every lookup is checked for
' success, and single-record lookups for exactly one row, before its data is read; any failure
' throws CacheItemException and stops building the report. The methods rely on shared fields such
' as _taxReturnID, _clientID, _taxYear and _report already holding values for the return being
' reported.
#Region "Imports/Namespace"
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.BLL
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TaxReturn_QuestionSet = TELRAREL.Common.DAL.Silos.TaxReturn_QuestionSet
Imports WFDA = System.Drawing
#End Region

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport

#Region "Class Level Vars"
#End Region

#Region "Sections"
        ''' <summary>
        ''' Writes the company grid only when the question screen lookup for this return, with
        ''' screen argument 127, yields data. Otherwise neither the heading nor any company section
        ''' is added.
        ''' </summary>
        Private Sub TaxReturn_NonUSCompanyGrid()
            Dim itemTaxReturn_QuestionScreen = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 127)
            ' Success is tested before IsEmpty, so a failed lookup throws instead of being
            ' mistaken for an empty result and silently skipping the grid.
            If Not itemTaxReturn_QuestionScreen.Success Then Throw New CacheItemException(itemTaxReturn_QuestionScreen)
            If Not itemTaxReturn_QuestionScreen.IsEmpty Then

                ' Lists the companies attached to this return, one row per company.
                Dim itemCompanies = RENNONOR.DataLayer.TaxCompany_SimpleList.Get(_taxReturnID)
                If Not itemCompanies.Success Then Throw New CacheItemException(itemCompanies)
                ' The heading is added once, before the loop, so it appears even when the company
                ' list has no rows.
                _report.AddTextSection("Non-US Company Ownership Details", , , , , , 10, WFDA.Color.Black, WFDA.Color.LightGray)

                'within this loop, we get the details associated with this company grid subsection
                For Each row As DataRow In itemCompanies.Data.Rows
                    Dim taxCompanyId As Integer? = row.Field(Of Integer?)(TaxCompany_SimpleList.Fields.TAXCOMPANYID)
                    ' Rows with a null company id are skipped entirely, including the spacer and
                    ' divider added at the end of each company.
                    If taxCompanyId IsNot Nothing Then
                        Dim itemTaxCompany = RENNONOR.DataLayer.TaxCompany.Get(row.Field(Of Integer?)(TaxCompany_SimpleList.Fields.TAXCOMPANYID))
                        If Not itemTaxCompany.Success Then Throw New CacheItemException(itemTaxCompany)
                        ' The single-row check guarantees that every Rows(0) read below refers to
                        ' the one matching company record. Zero or several rows throw, with True
                        ' passed as the exception's second argument.
                        If Not itemTaxCompany.IsSingleRow Then Throw New CacheItemException(itemTaxCompany, True)

                        ' Every field block below follows the same pattern. A null field adds
                        ' nothing, so a partly filled company prints only its answered items.
                        ' Otherwise a caption is fetched by a fixed control id, using the client,
                        ' return type, year, spouse flag and workflow type as context, and is
                        ' followed by the value.
                        If itemTaxCompany.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCompany.Fields.COMPANYNAME) IsNot Nothing Then
                            ' Caption and value go into one section, so they reach the report
                            ' together through a single AddSection call.
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47376, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Value paragraphs pass True as AddParagraph's second argument, while
                            ' caption paragraphs use the default, so the two can be formatted
                            ' apart.
                            section.AddParagraph(itemTaxCompany.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCompany.Fields.COMPANYNAME), True)
                            _report.AddSection(section)
                        End If

                        ' The country is stored as an id, so it is resolved to a country name
                        ' through a further lookup before it is printed.
                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COUNTRYID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47378, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            ' The caption is already in the section, but the section only reaches
                            ' the report after this lookup succeeds and returns exactly one row. A
                            ' failure throws before AddSection, leaving no half-filled entry.
                            Dim itemCountry = RENNONOR.DataLayer.Country.Get(itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COUNTRYID))
                            If Not itemCountry.Success Then Throw New CacheItemException(itemCountry)
                            If Not itemCountry.IsSingleRow Then Throw New CacheItemException(itemCountry, True)
                            section.AddParagraph(itemCountry.Data.Rows(0).Field(Of String)(Country.Fields.COUNTRYNAME), True)
                            _report.AddSection(section)
                        End If

                        ' Yes/no answers are stored as ids and resolved through YNAnswer.Get, with
                        ' its first argument omitted and the id passed second. The same lookup
                        ' repeats in the blocks that follow, each with its own caption id and
                        ' answer field.
                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.OWNERSHIP100PERCENTYNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47381, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.OWNERSHIP100PERCENTYNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        ' The Form 5471 filed type id is resolved to its FILEDTYPENAME text, using
                        ' the same success and single-row checks as the other lookups.
                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.FORM5471FILEDTYPEID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47380, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemForm5471FiledType = RENNONOR.DataLayer.Form5471FiledType.Get(itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.FORM5471FILEDTYPEID))
                            If Not itemForm5471FiledType.Success Then Throw New CacheItemException(itemForm5471FiledType)
                            If Not itemForm5471FiledType.IsSingleRow Then Throw New CacheItemException(itemForm5471FiledType, True)
                            section.AddParagraph(itemForm5471FiledType.Data.Rows(0).Field(Of String)(Form5471FiledType.Fields.FILEDTYPENAME), True)
                            _report.AddSection(section)
                        End If

                        ' Each remaining block reads a different yes/no field from the same
                        ' company row. The blocks run in a fixed order, which sets the order of
                        ' the lines in the printed report.
                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.CONTINUETOFILEYNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47377, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.CONTINUETOFILEYNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COMPLETEBEFOREAPRIL15YNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47385, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COMPLETEBEFOREAPRIL15YNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.EXTENSIONYNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47379, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.EXTENSIONYNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.TREATASFDEYNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(47384, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.TREATASFDEYNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        ' This field uses caption id 49797, which lies outside the 47376–47385
                        ' range used by the other captions in this grid.
                        If itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COMPANYQUESTIONNAIREYNANSWERID) IsNot Nothing Then
                            Dim section = New NonBreakingTextSection(_report.PageType)
                            section.AddParagraph(CaptionHelper.GetScreenControlCaption(49797, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim itemYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(, itemTaxCompany.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCompany.Fields.COMPANYQUESTIONNAIREYNANSWERID))
                            If Not itemYNAnswer.Success Then Throw New CacheItemException(itemYNAnswer)
                            If Not itemYNAnswer.IsSingleRow Then Throw New CacheItemException(itemYNAnswer, True)
                            section.AddParagraph(itemYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(section)
                        End If

                        ' After each company, one vertical spacer is added; a divider line is
                        ' added only when row.IsNotLast() is true, so no divider is added when it
                        ' returns false.
                        _report.AddVerticalSpacerSection(1)
                        ' IsNotLast is called on the DataRow itself, so its result depends on the
                        ' row's position among the rows of the company list.
                        If row.IsNotLast() Then _report.AddVerticalLineSection()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds the trust ownership bookmark and heading only when question set 33 for this return
        ''' yields data. The bookmark is added first, and the heading right after it.
        ''' </summary>
        Private Sub TrustOwnershipSection()
            ' Unlike the screen lookup above, this call passes the set id first and the return id
            ' second.
            Dim itemTaxReturn_QuestionSet = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(33, _taxReturnID)
            ' As in the company grid, failure is tested before emptiness, so a failed lookup
            ' throws instead of silently omitting the trust section.
            If Not itemTaxReturn_QuestionSet.Success Then Throw New CacheItemException(itemTaxReturn_QuestionSet)
            If Not itemTaxReturn_QuestionSet.IsEmpty Then
                _report.AddBookmarkSection("Trust Ownership")
                _report.AddTextSection("Trust Ownership", , , , , , 13, WFDA.Color.Black, WFDA.Color.DarkGray)

            End If
        End Sub
#End Region

    End Class
End Namespace
