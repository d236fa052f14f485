' Builds the US and non-US bank interest parts of a tax return report by appending sections, in
' call order, to the shared _report held by the partial class. Each routine first looks up the
' return's question screen record for one page and adds nothing at all when that lookup comes back
' empty. The US routine walks a list of interest IDs, loads each full interest record and emits
' one caption/value block per populated field. The non-US routine reads a single summary row and
' shows either its yes/no answer or a placeholder. Both depend on the class fields _taxReturnID,
' _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID being set
' beforehand, and any failed or wrongly sized lookup throws CacheItemException, so output stops
' partway through.
Imports System.Drawing
Imports Domain = TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport

#Region "Declarations"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Renders one block of sections per US interest record, so the number of blocks follows
        ''' the number of list rows with a non-null interest ID.
        ''' </summary>
        Private Sub TaxReturn_USInterestGrid()
            ' TenantID is passed as Nothing, so the lookup is keyed only by the return and the
            ' page number.
            Dim cacheReturnQuestionScreen As Framework.CacheItem = _
(RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(
TenantID:=Nothing,
ReturnID:=_taxReturnID,
PageID:=134))
            ' A failed lookup is an error and stops the report, while a successful but empty
            ' result just means this section is skipped.
            If Not cacheReturnQuestionScreen.Success Then Throw New Structures.CacheItemException(cacheReturnQuestionScreen)
            If Not cacheReturnQuestionScreen.IsEmpty Then
                Dim cacheInterestList As Framework.CacheItem = RENNONOR.DataLayer.TaxInterest_USSimpleList.Get(_taxReturnID)
                If Not cacheInterestList.Success Then Throw New Structures.CacheItemException(cacheInterestList)
                ' The heading is added before the list is read, so it still appears when the
                ' return has no interest rows.
                _report.AddTextSection("US Bank Interest Details", Nothing, AlignmentH.Left, AbstractBorderType.OuterLine, True, False, 10, Color.Black, Color.LightGray, Nothing, Nothing, False, 0, Nothing, SpacerType.DoubleSpace)
                ' The list rows carry only IDs. Each ID triggers its own TaxInterest lookup, so a
                ' list of five rows costs five further fetches.
                For Each intRow As DataRow In cacheInterestList.Data.Rows
                    ' A row with a null TAXINTERESTID is skipped entirely, with no fields, no
                    ' spacer and no separator line.
                    If intRow.Field(Of Integer?)(Domain.TaxInterest_USSimpleList.Fields.TAXINTERESTID).HasValue Then
                        Dim cacheTaxInterest As Framework.CacheItem = RENNONOR.DataLayer.TaxInterest.Get(intRow.Field(Of Integer?)(Domain.TaxInterest_USSimpleList.Fields.TAXINTERESTID))
                        If Not cacheTaxInterest.Success Then Throw New Structures.CacheItemException(cacheTaxInterest)
                        ' The extra True argument is passed only on the row-count checks,
                        ' separating "not exactly one row" from a failed fetch.
                        If Not cacheTaxInterest.IsSingleRow Then Throw New Structures.CacheItemException(cacheTaxInterest, True)
                        ' Safe to index row 0 only because the IsSingleRow check above has already
                        ' confirmed there is exactly one row.
                        Dim intInterestRow As DataRow = cacheTaxInterest.Data.Rows(0)
                        ' Every field below follows the same pattern: skip it when null, otherwise
                        ' add a section holding the screen caption followed by the value, then a
                        ' double spacer. Removing a null check would make the lookups or the
                        ' .Value calls fail on DBNull data.
                        If intInterestRow.Field(Of Integer?)(Domain.TaxInterest.Fields.TSJTYPEID).HasValue Then
                            Dim nbtsInterestType As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            ' The caption text comes from CaptionHelper for a fixed screen control
                            ' ID and can vary by client, return type, year, spouse flag and
                            ' workflow type, all passed from the class fields.
                            nbtsInterestType.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=45973,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            Dim cacheInterestType As Framework.CacheItem = RENNONOR.DataLayer.TSJType.Get(intInterestRow.Field(Of Integer?)(Domain.TaxInterest.Fields.TSJTYPEID))
                            If Not cacheInterestType.Success Then Throw New Structures.CacheItemException(cacheInterestType)
                            If Not cacheInterestType.IsSingleRow Then Throw New Structures.CacheItemException(cacheInterestType, True)
                            ' The stored value is a type ID, so the type name shown comes from a
                            ' second lookup that must also return exactly one row.
                            nbtsInterestType.AddParagraph(cacheInterestType.Data.Rows(0).Field(Of String)(Domain.TSJType.Fields.TSJTYPENAME), True)
                            _report.AddSection(nbtsInterestType, SpacerType.DoubleSpace)
                        End If
                        ' Field(Of String) yields Nothing for DBNull, so this test skips only
                        ' missing values. An empty string still produces a section with a blank
                        ' value.
                        If intInterestRow.Field(Of String)(Domain.TaxInterest.Fields.BANKNAME) IsNot Nothing Then
                            Dim nbtsBankName As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsBankName.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=45965,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            nbtsBankName.AddParagraph(intInterestRow.Field(Of String)(Domain.TaxInterest.Fields.BANKNAME), True)
                            _report.AddSection(nbtsBankName, SpacerType.DoubleSpace)
                        End If
                        If intInterestRow.Field(Of String)(Domain.TaxInterest.Fields.BANKACCOUNTNO) IsNot Nothing Then
                            Dim nbtsBankAcctNo As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsBankAcctNo.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=45964,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            nbtsBankAcctNo.AddParagraph(intInterestRow.Field(Of String)(Domain.TaxInterest.Fields.BANKACCOUNTNO), True)
                            _report.AddSection(nbtsBankAcctNo, SpacerType.DoubleSpace)
                        End If
                        ' As with the type field, the stored value is a YNAnswer key, and the
                        ' displayed text is the looked-up answer name.
                        If intInterestRow.Field(Of Integer?)(Domain.TaxInterest.Fields.FORM1099YNANSWERID).HasValue Then
                            Dim nbtsForm1099Answer As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsForm1099Answer.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=49727,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            Dim cacheForm1099Answer As Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(isCategory:=False, pk:=intInterestRow.Field(Of Integer?)(Domain.TaxInterest.Fields.FORM1099YNANSWERID))
                            If Not cacheForm1099Answer.Success Then Throw New Structures.CacheItemException(cacheForm1099Answer)
                            If Not cacheForm1099Answer.IsSingleRow Then Throw New Structures.CacheItemException(cacheForm1099Answer, True)
                            nbtsForm1099Answer.AddParagraph(cacheForm1099Answer.Data.Rows(0).Field(Of String)(Domain.YNAnswer.Fields.YNANSWERNAME), True)
                            _report.AddSection(nbtsForm1099Answer, SpacerType.DoubleSpace)
                        End If
                        ' The three amount fields use Decimal? so that a zero amount is still
                        ' shown. Only a null amount is omitted.
                        If intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.INTERESTAMT).HasValue Then
                            Dim nbtsAmount As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsAmount.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=45967,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            ' The amount is passed as text together with the format pattern and
                            ' the extra flags. The same argument list is repeated for the tax and
                            ' prior-year amounts.
                            nbtsAmount.AddParagraph(CStr(intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.INTERESTAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(nbtsAmount, SpacerType.DoubleSpace)
                        End If
                        If intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.TAXAMT).HasValue Then
                            Dim nbtsTaxWithheld As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsTaxWithheld.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=45968,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            nbtsTaxWithheld.AddParagraph(CStr(intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.TAXAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(nbtsTaxWithheld, SpacerType.DoubleSpace)
                        End If
                        ' This is the last optional field. Its order here fixes its position as
                        ' the final item in each record's block.
                        If intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.PRIORYEARINTERESTAMTUSD).HasValue Then
                            Dim nbtsPriorYearInterest As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                            nbtsPriorYearInterest.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=49836,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                            nbtsPriorYearInterest.AddParagraph(CStr(intInterestRow.Field(Of Decimal?)(Domain.TaxInterest.Fields.PRIORYEARINTERESTAMTUSD).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(nbtsPriorYearInterest, SpacerType.DoubleSpace)
                        End If
                        ' The spacer is added once per rendered record, even when every optional
                        ' field was null and the block is otherwise empty.
                        _report.AddVerticalSpacerSection(1)
                        ' The divider line between records depends on GeneralHelpers.IsNotLast for
                        ' the list row, so its placement follows the list's row positions rather
                        ' than the count of rendered blocks.
                        If GeneralHelpers.IsNotLast(intRow) Then _report.AddVerticalLineSection()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Renders the non-US interest part from a single summary row. Unlike the US routine, it
        ''' does not loop.
        ''' </summary>
        Private Sub TaxReturn_NonUSInterest()
            Dim cacheNonUSInterestQuestionScreen As Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(TenantID:=Nothing, ReturnID:=_taxReturnID, PageID:=60)
            If Not cacheNonUSInterestQuestionScreen.Success Then Throw New Structures.CacheItemException(cacheNonUSInterestQuestionScreen)
            ' The heading and everything after it appear only when a question screen record exists
            ' for this page.
            If Not cacheNonUSInterestQuestionScreen.IsEmpty Then
                _report.AddTextSection("Non-US Bank Interest", Nothing, AlignmentH.Left, AbstractBorderType.OuterLine, True, False, 10, Color.Black, Color.LightGray, Nothing, Nothing, False, 0, Nothing, SpacerType.DoubleSpace)
                ' The summary must hold exactly one row. Zero or several rows throw instead of
                ' rendering.
                Dim cacheNonUSInterest As Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSInterest.Get(_taxReturnID)
                If Not cacheNonUSInterest.Success Then Throw New Structures.CacheItemException(cacheNonUSInterest)
                If Not cacheNonUSInterest.IsSingleRow Then Throw New Structures.CacheItemException(cacheNonUSInterest, True)
                ' Records whether any answer section was emitted, so the placeholder text is shown
                ' only when nothing was.
                Dim blnAddedRows As Boolean : blnAddedRows = False
                ' Example: when NONUSINTERESTYNANSWERID is null, the flag stays False, and the
                ' output is the heading, the view caption and then "No answers provided". When it
                ' holds a key, the answer section appears and the placeholder is left out.
                If cacheNonUSInterest.Data.Rows(0).Field(Of Integer?)(Domain.TaxReturn_NonUSInterest.Fields.NONUSINTERESTYNANSWERID).HasValue Then
                    Dim nbtsForm1099QuestionAnswer As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.OuterLine)
                    blnAddedRows = True
                    nbtsForm1099QuestionAnswer.AddParagraph(
CaptionHelper.GetScreenControlCaption( _
screenControlID:=36795,
Client:=_clientID,
TaxReturnType:=_taxReturnTypeID,
TaxYear:=_taxYear,
IsSpouse:=_inclSpouse_IsYes,
WorkflowType:=_workflowTypeID))
                    Dim cacheForm1099Answer As Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(isCategory:=False, pk:=cacheNonUSInterest.Data.Rows(0).Field(Of Integer?)(Domain.TaxReturn_NonUSInterest.Fields.NONUSINTERESTYNANSWERID))
                    If Not cacheForm1099Answer.Success Then Throw New Structures.CacheItemException(cacheForm1099Answer)
                    If Not cacheForm1099Answer.IsSingleRow Then Throw New Structures.CacheItemException(cacheForm1099Answer, True)
                    nbtsForm1099QuestionAnswer.AddParagraph(cacheForm1099Answer.Data.Rows(0).Field(Of String)(Domain.YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(nbtsForm1099QuestionAnswer, SpacerType.DoubleSpace)
                End If
                ' This caption is added unconditionally and uses GetViewCellCaption rather than
                ' GetScreenControlCaption, so it sits between the optional answer and the
                ' placeholder in every case.
                _report.AddTextSection(
                    CaptionHelper.GetViewCellCaption(
                        screenControlID:=34307,
                        Client:=_clientID,
                        TaxReturnType:=_taxReturnTypeID,
                        TaxYear:=_taxYear,
                        IsSpouse:=_inclSpouse_IsYes,
                        WorkflowType:=_workflowTypeID),
                    Nothing,
                    AlignmentH.Left,
                    AbstractBorderType.OuterLine,
                    False,
                    False,
                    10,
                    Nothing,
                    Nothing,
                    True,
                    False,
                    False,
                    0,
                    Nothing,
                    SpacerType.DoubleSpace)

                ' Only this one answer field sets the flag, so the placeholder depends solely on
                ' whether that field is null.
                If Not blnAddedRows Then
                    _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.OuterLine, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.DoubleSpace)
                End If
                ' A closing spacer separates this part from whatever the caller adds next. It is
                ' added only on the path where the heading was also added.
                _report.AddVerticalSpacerSection(1)
            End If
        End Sub

#End Region

    End Class
End Namespace
