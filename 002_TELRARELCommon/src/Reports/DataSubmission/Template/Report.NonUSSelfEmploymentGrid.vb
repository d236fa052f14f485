' Builds the non-US self-employment part of a tax-return data-submission report, as one piece of
' the partial Report class. A single private routine first checks a question-screen cache item for
' the current return. If that item is empty, the routine adds nothing. Otherwise it loads the list
' of non-US self-employment entries and writes a shaded heading. For each entry that has an ID, it
' loads the full self-employment record and appends one caption/value text section per populated
' field to the shared _report. Captions come from CaptionHelper using the return's client, type,
' year, spouse flag and workflow fields. ID fields are turned into names by further data-layer
' lookups. Any failed or wrongly sized cache read throws a CacheItemException, so output after
' that point is abandoned.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports System.Drawing

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements IReport

#Region "Tax Return Screens"

    ''' <summary>
    ''' The shared fields _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes,
    ''' _workflowTypeID and _report must be set before this runs, because every lookup and caption
    ''' below reads them. The routine only appends sections to _report and returns nothing.
    ''' </summary>
    Private Sub TaxReturn_NonUSSelfEmploymentGrid()
        ' Reads the question-screen cache item for this return, passing Nothing as the first
        ' argument and 130 as the last. Its rows are never read; only Success and IsEmpty are
        ' used.
        Dim lTaxReturn_QuestionScreenDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 130)
        ' A failed read throws here, before anything has been appended to _report.
        If lTaxReturn_QuestionScreenDT.Success = False Then Throw New Structures.CacheItemException(lTaxReturn_QuestionScreenDT)
        ' When the screen item is empty, the whole block is left out of the report, heading
        ' included.
        If lTaxReturn_QuestionScreenDT.IsEmpty = False Then

            ' The list is keyed by the return alone. Each of its rows carries a nullable
            ' self-employment ID, and each ID drives one detail block below.
            Dim lTaxSelfEmployment_NonUSSimpleListDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(_taxReturnID)
            ' Only Success is checked, so an empty list still passes and produces the heading with
            ' no entries under it.
            If lTaxSelfEmployment_NonUSSimpleListDT.Success = False Then Throw New Structures.CacheItemException(lTaxSelfEmployment_NonUSSimpleListDT)

            ' The heading is written once, before the loop. The positional arguments pass True,
            ' 10, and black text on a light grey background; all other options keep their
            ' defaults.
            _report.AddTextSection("Non-US Self-Employment Income Details", , , , True, , 10, Color.Black, Color.LightGray)

            'add data
            For Each lTaxSelfEmployment_NonUSSimpleListDR As DataRow In lTaxSelfEmployment_NonUSSimpleListDT.Data.Rows

                ' Rows whose ID is DBNull are skipped entirely, including the footnote, spacer and
                ' separator line added at the end of this block.
                If lTaxSelfEmployment_NonUSSimpleListDR.Field(Of Integer?)(DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID).HasValue = True Then

                    ' Loads the full self-employment record by the list row's ID. Every field
                    ' block below reads Rows(0) of this result.
                    Dim lTaxSelfEmploymentDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxSelfEmployment.Get(lTaxSelfEmployment_NonUSSimpleListDR.Field(Of Integer?)(DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID))
                    ' The detail read must also succeed; a failure throws and stops processing of
                    ' the remaining entries.
                    If lTaxSelfEmploymentDT.Success = False Then Throw New Structures.CacheItemException(lTaxSelfEmploymentDT)
                    ' The record must be exactly one row, so Rows(0) always exists below. Zero or
                    ' several rows throw, with True passed as the second argument.
                    If lTaxSelfEmploymentDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lTaxSelfEmploymentDT, True)

                    ' Each field follows the same pattern: test the value with Is Nothing or
                    ' HasValue, build a fresh section, add the caption paragraph, add the value
                    ' paragraph with True as the second argument, then append the section. A
                    ' missing value produces no section at all, so no empty label is printed. For
                    ' string fields only Nothing, which is how a DBNull arrives, is skipped; an
                    ' empty string still prints its caption with a blank value.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSNAME) Is Nothing = False Then
                        ' Each field gets a new section so every caption and its value sit in one
                        ' section object. The section is created with the report's PageType.
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        ' The caption text is looked up by control number together with the
                        ' return's client, return type, year, spouse flag and workflow values,
                        ' rather than being written into this code.
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46718, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The business activity area is stored as an ID; the nested lookup below turns
                    ' it into its display name.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49871, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' The caption paragraph is already in the section when this lookup runs.
                        ' The section is appended only after the name has been added, so a throw
                        ' here leaves no caption without its value in _report.
                        Dim lBusinessActivityAreaDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.BusinessActivityArea.Get(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID))
                        If lBusinessActivityAreaDT.Success = False Then Throw New Structures.CacheItemException(lBusinessActivityAreaDT)
                        If lBusinessActivityAreaDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lBusinessActivityAreaDT, True)
                        lNonBreakingTextSection.AddParagraph(lBusinessActivityAreaDT.Data.Rows(0).Field(Of String)(DAL.Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The activity code, exchange-rate text, US-dollar income, US-dollar local tax
                    ' and the closing footnote pass Color.Blue for both caption and value. This
                    ' sets them apart from entries that use the default colour.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYCODE) Is Nothing = False Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(51181, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYCODE), True, Color.Blue)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' Uses the same ID-to-name pattern as the activity area, through the
                    ' BusinessActivity lookup.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYID).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49728, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lBusinessActivityDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.BusinessActivity.Get(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYID))
                        If lBusinessActivityDT.Success = False Then Throw New Structures.CacheItemException(lBusinessActivityDT)
                        If lBusinessActivityDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lBusinessActivityDT, True)
                        lNonBreakingTextSection.AddParagraph(lBusinessActivityDT.Data.Rows(0).Field(Of String)(DAL.Silos.BusinessActivity.Fields.BUSINESSACTIVITYNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The free-text activity name is printed as entered and is tested separately
                    ' from the BUSINESSACTIVITYID block above, so both can appear for one entry.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME) Is Nothing = False Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46720, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' Resolves the TSJ type ID to its name through the TSJType lookup; the same
                    ' one-row rule applies.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.TSJTYPEID).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46730, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lTSJTypeDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.TSJType.Get(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.TSJTYPEID))
                        If lTSJTypeDT.Success = False Then Throw New Structures.CacheItemException(lTSJTypeDT)
                        If lTSJTypeDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lTSJTypeDT, True)
                        lNonBreakingTextSection.AddParagraph(lTSJTypeDT.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The currency is printed as its code from the Currency table, not as a name.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.CURRENCYID).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46721, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lCurrencyDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.Currency.Get(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.CURRENCYID))
                        If lCurrencyDT.Success = False Then Throw New Structures.CacheItemException(lCurrencyDT)
                        If lCurrencyDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lCurrencyDT, True)
                        lNonBreakingTextSection.AddParagraph(lCurrencyDT.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.INCOME).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46723, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' The format {0:###,0.00} groups thousands and always shows two decimals
                        ' with at least one integer digit. For example, 1234567.5 prints as
                        ' 1,234,567.50 and 0.5 prints as 0.50; the separators follow the current
                        ' culture. The fifth argument, True, is passed on every amount and count,
                        ' while the date passes True in the sixth position instead.
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.INCOME), True, , "{0:###,0.00}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The prior-year US-dollar income uses the same two-decimal format as INCOME.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49873, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD), True, , "{0:###,0.00}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    'N/A TaxSelfEmployment.FXRATEID
                    'N/A TaxSelfEmployment.COUNTRYID
                    'N/A TaxSelfEmployment.COUNTRYRESIDENSTARTDATE

                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.EXPENSEYNANSWERID).HasValue = True Then 'TaxSelfEmployment.EXPENSEYNANSWERID
                        ' Yes/no fields store an answer ID. YNAnswer.Get is called with False
                        ' followed by that ID and must return one row, whose answer name is
                        ' printed.
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46743, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lYNAnswerDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.EXPENSEYNANSWERID))
                        If lYNAnswerDT.Success = False Then Throw New Structures.CacheItemException(lYNAnswerDT)
                        If lYNAnswerDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lYNAnswerDT, True)
                        lNonBreakingTextSection.AddParagraph(lYNAnswerDT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The local-tax answer is looked up the same way. It and the LOCALTAX amount
                    ' below are tested separately, so either one can print without the other.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.LOCALTAXYNANSWERID).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46725, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lYNAnswerDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.LOCALTAXYNANSWERID))
                        If lYNAnswerDT.Success = False Then Throw New Structures.CacheItemException(lYNAnswerDT)
                        If lYNAnswerDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lYNAnswerDT, True)
                        lNonBreakingTextSection.AddParagraph(lYNAnswerDT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The local tax amount uses the same two-decimal format as the income fields.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.LOCALTAX).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46724, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.LOCALTAX), True, , "{0:###,0.00}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxSelfEmployment.Fields.STARTDATE).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46727, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' The format {0:dd MMM yyyy} gives a two-digit day, an abbreviated month
                        ' name and a four-digit year, with the month name taken from the current
                        ' culture.
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxSelfEmployment.Fields.STARTDATE), True, , "{0:dd MMM yyyy}", , True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The full address is one stored string and is printed as a single value
                    ' paragraph.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.FULLADDRESS) Is Nothing = False Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46732, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.FULLADDRESS), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The home-use answer ID is looked up like the other yes/no fields.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.USEDHOMEYNANSWERID).HasValue = True Then 'TaxSelfEmployment.USEDHOMEYNANSWERID
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46731, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        Dim lYNAnswerDT As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.USEDHOMEYNANSWERID))
                        If lYNAnswerDT.Success = False Then Throw New Structures.CacheItemException(lYNAnswerDT)
                        If lYNAnswerDT.IsSingleRow = False Then Throw New Structures.CacheItemException(lYNAnswerDT, True)
                        lNonBreakingTextSection.AddParagraph(lYNAnswerDT.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.HOMESQFT).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46722, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' Square-footage counts are integers, so .Value is passed and {0:n0} adds
                        ' grouping with no decimals. For example, 12500 prints as 12,500.
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.HOMESQFT).Value, True, , "{0:n0}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The business area uses the same count format. It is not compared with
                    ' HOMESQFT here; each count prints independently.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSSQFT).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46719, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmployment.Fields.BUSINESSSQFT).Value, True, , "{0:n0}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The notes are printed as one paragraph of free text.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.NOTES) Is Nothing = False Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(46726, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.NOTES), True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The exchange-rate text is a stored string shown in blue like the other
                    ' conversion fields. No rate is computed in this routine.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.EXCHANGERATETEXT) Is Nothing = False Then 'TaxSelfEmployment.EXCHANGERATETEXT
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47428, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmployment.Fields.EXCHANGERATETEXT), True, Color.Blue)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The US-dollar figures are read from the record as stored. Nothing here
                    ' multiplies INCOME by a rate, so these values come straight from the data
                    ' layer.
                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.USDINCOME).HasValue = True Then
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47426, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.USDINCOME).Value, True, Color.Blue, "{0:###,0.00}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    If lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.USDLOCALTAX).HasValue = True Then 'TaxSelfEmployment.USDLOCALTAX
                        Dim lNonBreakingTextSection As New Sections.NonBreakingTextSection(_report.PageType)
                        lNonBreakingTextSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47427, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                        lNonBreakingTextSection.AddParagraph(lTaxSelfEmploymentDT.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmployment.Fields.USDLOCALTAX).Value, True, Color.Blue, "{0:###,0.00}", True)
                        _report.AddSection(lNonBreakingTextSection)
                    End If

                    ' The footnote is added for every processed entry, whether or not any
                    ' US-dollar field was printed. It keeps the default options apart from blue
                    ' text.
                    _report.AddTextSection(
                    "US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", ,
                    , , , , , Color.Blue)

                    ' Adds a one-unit spacer after the footnote and before any separator line, so
                    ' entries stay visually apart.
                    _report.AddVerticalSpacerSection(1)

                    ' Whether the separator is added depends on the list row's position, not on
                    ' which fields were printed. It is added after the spacer, so it falls between
                    ' consecutive entries.
                    If GeneralHelpers.IsNotLast(lTaxSelfEmployment_NonUSSimpleListDR) = True Then _report.AddVerticalLineSection() 'just add a vertical line to seperate each item in the list
                End If
            Next 'Each row
        End If

    End Sub

#End Region 'TAX RETURN SCREENS END

End Class
End Namespace
