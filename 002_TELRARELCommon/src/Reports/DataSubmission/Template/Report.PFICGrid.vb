' Adds the PFIC part of a data-submission report. When the tax return has a saved row for question
' screen 123, it lists the return's PFIC records. For each record that has an ID, it loads the
' full record and writes one caption-and-value block per filled-in field. Captions come from
' GetScreenControlCaption, keyed by a control number plus the client, return type, tax year,
' spouse flag and workflow type held in class fields; coded values are turned into display text by
' separate lookups. A failed data call, or a lookup that is not a single row, raises
' CacheItemException and stops the report; blocks go onto the shared _report in code order, with a
' spacer after each record and a rule between records.
Imports RalnoRo.Reporting.Prototypes
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Objects
Imports RalnoRo.Reporting.Data
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering.TableFunctions
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.SQL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.CaptionHelper

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport


#Region "Questions related to:"
        'Info on PFIC

#End Region

        ''' <summary>
        ''' Reads _taxReturnID, _report, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes
        ''' and _workflowTypeID from the class, so these must already describe the current return
        ''' before it runs. It returns nothing and works only by appending sections to _report, so
        ''' its output lands after whatever was added before the call.
        ''' </summary>
        Private Sub TaxReturn_PFICGrid()
            Dim _result As CacheItem

            ' The question-screen lookup acts as a gate for the whole PFIC block: id is left as
            ' Nothing, and only the return ID and screen 123 are supplied.
            _result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(id:=Nothing,
                                                                  taxReturnID:=_taxReturnID,
                                                                  screenID:=123)
            ' A failed call is not treated as empty. It is wrapped and thrown, so a data error
            ' aborts report building instead of quietly leaving the PFIC part out.
            If Not _result.Success Then Throw New CacheItemException(_result)

            ' A successful but empty result leaves the report unchanged, with no heading and no
            ' records.
            If Not _result.IsEmpty Then
                Dim _list As CacheItem
                ' The simple list is used only for the IDs of this return's PFIC records; each
                ' full record is fetched one at a time inside the loop.
                _list = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(taxReturnID:=_taxReturnID)
                If Not _list.Success Then Throw New CacheItemException(_list)

                ' The heading is added once the gate passes and before the list rows are examined,
                ' so a return with screen answers but no list rows still gets the heading with
                ' nothing under it.
                _report.AddTextSection("PFIC Account Details")

                ' Rows are handled in the order the list returns them, and each qualifying row
                ' produces its own group of sections followed by a spacer.
                For Each _row As DataRow In _list.Data.Rows
                    ' Field(Of Integer?) maps a DBNull cell to Nothing, so a list row without an
                    ' ID is skipped entirely: no fetch, no spacer and no separator line.
                    If _row.Field(Of Integer?)(TaxPFIC_SimpleList.Fields.TAXPFICID) IsNot Nothing Then
                        Dim _result3 As CacheItem
                        ' The record is fetched by the list row's ID, and every block below reads
                        ' that same single row as _result3.Data.Rows(0).
                        _result3 = RENNONOR.DataLayer.TaxPFIC.Get(id:=_row.Field(Of Integer?)(TaxPFIC_SimpleList.Fields.TAXPFICID))
                        If Not _result3.Success Then Throw New CacheItemException(_result3)
                        ' Checking IsSingleRow before any Rows(0) access keeps the blocks below
                        ' from indexing an empty table; this failure uses the two-argument
                        ' exception constructor with True.
                        If Not _result3.IsSingleRow Then Throw New CacheItemException(_result3, True)

                        'Info on PFIC
                        'CASE 48112:   Account Details
                        If _result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.PFICNAME) IsNot Nothing Then
                            ' Every field below follows this pattern: a new NonBreakingTextSection
                            ' built for _report.PageType, a caption paragraph, a value paragraph,
                            ' then AddSection. A DBNull cell produces no section at all, so an
                            ' empty field leaves no caption behind.
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            ' The caption text is not written in the code: the control number, the
                            ' same one named in the comment above the block, is passed with the
                            ' six return-level values, and the wording is resolved from them for
                            ' each return.
                            _section.AddParagraph(GetScreenControlCaption(48112, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Plain text columns are printed straight from the record. Every value
                            ' paragraph passes True as its second argument, and no caption
                            ' paragraph does.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.PFICNAME), True)
                            ' Sections are appended in the order of these If blocks, so moving a
                            ' block moves that field in the printed report. The control numbers
                            ' are not in ascending order, so their order says nothing about where
                            ' a block goes.
                            _report.AddSection(_section)
                        End If

                        'CASE 48122:   PFIC Type
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.TSJTYPEID) IsNot Nothing Then
                            ' Coded fields hold an ID rather than text. The caption is added
                            ' before the lookup, so a failed lookup throws after the section is
                            ' built but before it reaches the report.
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48122, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The type ID is resolved through TSJType with the same Success and
                            ' IsSingleRow checks, so an ID with no single matching type row stops
                            ' the whole report.
                            _result2 = RENNONOR.DataLayer.TSJType.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.TSJTYPEID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            ' Only the type's name column is printed; the stored ID itself never
                            ' appears in the output.
                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48106:   PFIC Form 8621 Complete
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FORM8621FILEDYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48106, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' Yes/no answers are stored as IDs into YNAnswer, and this lookup
                            ' turns the ID into its display name. The same lookup, check and print
                            ' sequence repeats for every YNANSWERID column in this method.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FORM8621FILEDYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48090:   Account Reference
                        If _result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.ACCOUNTREF) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48090, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.ACCOUNTREF), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48124:   Official Address
                        If _result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.FULLADDRESS) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48124, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.FULLADDRESS), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48097:   PFIC Incorporated Jurisdiction Country
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.COUNTRYID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48097, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The country lookup passes False for primaryOnly, mirrorOntoPrimary
                            ' and countryBySubdivisionID, and the COUNTRYNAME column of the single
                            ' returned row is printed.
                            _result2 = RENNONOR.DataLayer.Country.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.COUNTRYID), primaryOnly:=False, mirrorOntoPrimary:=False, countryBySubdivisionID:=False)
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(Country.Fields.COUNTRYNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48098:   PFIC Incorporated Jurisdiction Currency
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.CURRENCYID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48098, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' Currency follows the same lookup-and-check pattern as country, but
                            ' keyed by CURRENCYID.
                            _result2 = RENNONOR.DataLayer.Currency.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.CURRENCYID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            ' For currency the code column is printed rather than a name.
                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(Currency.Fields.CURRENCYCODE), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48111:   PFIC Description
                        If _result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.PFICDESC) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48111, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The description is printed as stored, with no length limit or
                            ' formatting applied here.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of String)(TaxPFIC.Fields.PFICDESC), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48103:   PFIC First Year in Which Asset Acquired
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARACQUIREDYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48103, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' As with the other yes/no fields, a DBNull
                            ' FIRSTYEARACQUIREDYNANSWERID skips the block, while any non-null ID
                            ' must match exactly one YNAnswer row or the report stops.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARACQUIREDYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48192:   Start date
                        If _result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.STARTDATE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48192, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Dates use the .NET custom format dd MMM yyyy: a two-digit day, an
                            ' abbreviated month name and a four-digit year, with any time part
                            ' left out of the text. Every date field in this method passes the
                            ' same remaining arguments.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.STARTDATE), True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48191:   End date
                        If _result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ENDDATE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48191, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Start and end dates are tested separately, so either can appear
                            ' without the other, and this code does not check their order.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ENDDATE), True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48105:   PFIC First Year Traded on Public or Foreign Exchange
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARTRADEDYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48105, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The first-year-traded answer is resolved through YNAnswer exactly
                            ' like the other yes/no fields above.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARTRADEDYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48104:   First Year Filing Return as a PFIC
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARFILINGYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48104, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' This first-year-filing answer is independent of the
                            ' first-year-acquired and first-year-traded answers; each is shown
                            ' only when its own ID column is filled.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.FIRSTYEARFILINGYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48114:   Qualified Electing Fund (QEF) Election in Effect
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.QEFYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48114, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The QEF answer is looked up the same way; a DBNull cell leaves the
                            ' block out rather than printing an empty answer.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.QEFYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48113:   Is PFIC Shares or Interest Owned Through Partnership, Trust, or Other Entity
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.QEFFOREIGNPARTNERSHIPYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48113, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The column name differs from the caption topic in the comment above,
                            ' but the block only reads QEFFOREIGNPARTNERSHIPYNANSWERID and prints
                            ' its YNAnswer name.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.QEFFOREIGNPARTNERSHIPYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48107:   PFIC Marked to Market Election
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.MARKTOMARKETYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48107, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' Mark-to-market uses the same yes/no resolution; none of these
                            ' election answers depends on another in this code.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.MARKTOMARKETYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48118:   Number of units held at start of year
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.STARTOFYEARNOOFUNITS) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48118, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Unit counts use the format ###,0.###: thousands grouping, at least
                            ' one integer digit, and up to three decimals with trailing zeros
                            ' dropped. For example, 1234567.8912 prints as 1,234,567.891, 2.5 as
                            ' 2.5 and 0 as 0 (shown with comma grouping and a dot decimal).
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.STARTOFYEARNOOFUNITS), True, , "{0:###,0.###}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48091:   Date Acquired
                        If _result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ACQUIREDDATE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48091, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The acquired date uses the same dd MMM yyyy format and arguments as
                            ' the start and end dates.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ACQUIREDDATE), True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48119:   Value at Start of Year
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.STARTOFYEARVALUE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48119, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Money values use the format ###,0.00, which always shows two
                            ' decimals: 1234.5 prints as 1,234.50 and 0 as 0.00. No currency
                            ' symbol is added, though the currency code may be printed in its own
                            ' block above.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.STARTOFYEARVALUE), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48116:   Sold
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.SOLDYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48116, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The Sold answer is shown only when its ID column is filled, and it
                            ' does not control any other block.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.SOLDYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48115:   Sale Included in Capital Gains Income
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.SALEINCAPITALGAINYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48115, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The capital-gains answer is tested on its own column, so it is
                            ' printed whenever stored, whatever the Sold answer is.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.SALEINCAPITALGAINYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48094:   Acquisitions Additional
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.ADDITIONALYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48094, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The additional-acquisition answer is printed like the other yes/no
                            ' fields. The units, date and value blocks after it check only their
                            ' own columns, not this answer.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.ADDITIONALYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48092:   Number of Additional Units
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ADDITIONALNOOFUNITS) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48092, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' Additional units use the same three-decimal grouping format as the
                            ' start-of-year units, so both count columns read alike.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ADDITIONALNOOFUNITS), True, , "{0:###,0.###}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48095:   Additional Date
                        If _result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ADDITIONDATE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48095, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The additional date uses the same dd MMM yyyy format as the other
                            ' dates in this method.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.ADDITIONDATE), True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48093:   Additional Value
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ADDITIONALVALUE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48093, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The additional value is formatted with two fixed decimals like the
                            ' other money amounts; 0 prints as 0.00, not as a blank.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ADDITIONALVALUE), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48102:   Value at End of Year
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ENDOFYEARVALUE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48102, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The end-of-year value is printed as stored; nothing here derives it
                            ' from the start value or the additions.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.ENDOFYEARVALUE), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48123:   Unreversed Inclusion
                        If _result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.UNREVERSEDIINCLUSIONYNANSWERID) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48123, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                            Dim _result2 As CacheItem
                            ' The unreversed-inclusion answer uses the same yes/no lookup, so an
                            ' unmatched ID stops the report just like the others.
                            _result2 = RENNONOR.DataLayer.YNAnswer.Get(id:=_result3.Data.Rows(0).Field(Of Integer?)(TaxPFIC.Fields.UNREVERSEDIINCLUSIONYNANSWERID))
                            If Not _result2.Success Then Throw New CacheItemException(_result2)
                            If Not _result2.IsSingleRow Then Throw New CacheItemException(_result2, True)

                            _section.AddParagraph(_result2.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48099:   Distribution Amount
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.DISTRIBUTIONAMT) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48099, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The distribution amount and distribution date are separate columns,
                            ' and each is printed only when its own cell is not DBNull.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.DISTRIBUTIONAMT), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48100:   Distribution Date 
                        If _result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.DISTRIBUTIONDATE) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48100, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The distribution date uses the same dd MMM yyyy format as the other
                            ' dates.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Date?)(TaxPFIC.Fields.DISTRIBUTIONDATE), True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48193:   Distribution Year 1
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR1AMT) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48193, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The three past-distribution amounts are separate columns, each with
                            ' its own caption number. They print in year 1, 2, 3 order when
                            ' present, and a missing year simply leaves a gap in the sequence.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR1AMT), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48194:   Distribution Year 2
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR2AMT) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48194, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The second past-distribution amount uses the same two-decimal money
                            ' format, independent of whether year 1 was printed.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR2AMT), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        'CASE 48195:   Distribution Year 3
                        If _result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR3AMT) IsNot Nothing Then
                            Dim _section As New NonBreakingTextSection(_report.PageType)
                            _section.AddParagraph(GetScreenControlCaption(48195, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The third past-distribution block is the last field for the record;
                            ' any new field block belongs above the spacer.
                            _section.AddParagraph(_result3.Data.Rows(0).Field(Of Decimal?)(TaxPFIC.Fields.PASTDISTRIBUTIONYEAR3AMT), True, , "{0:###,0.00}", bolIsNumeric:=True)
                            _report.AddSection(_section)
                        End If

                        ' A one-unit vertical spacer closes each record that passed the ID check,
                        ' including the last one, even when none of its fields produced a section.
                        _report.AddVerticalSpacerSection(1)

                        ' IsNotLast is given the list row rather than the fetched record, so the
                        ' separator decision depends on the row's place in the list. It is reached
                        ' only for rows that passed the ID check.
                        If GeneralHelpers.IsNotLast(_row) Then
                            ' The horizontal rule sits after the spacer and divides consecutive
                            ' records; when IsNotLast is false, no rule is drawn.
                            _report.AddVerticalLineSection()
                        End If
                    End If
                Next
            End If
        End Sub


    End Class

End Namespace
