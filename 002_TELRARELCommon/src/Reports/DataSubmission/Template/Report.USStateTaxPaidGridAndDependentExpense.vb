' Renders two blocks of a data-submission report from cached data-layer lookups: state tax payment
' or refund details, and the child care expense answer. Each method first asks
' TaxReturn_QuestionScreen whether a given screen holds data for the current tax return, and
' writes nothing when that result is empty. Otherwise it adds a shaded heading. For each value
' that is present, it then adds a section made of a caption paragraph and the looked-up display
' text. Captions come from CaptionHelper, using the client, return type, year, spouse and workflow
' fields shared across this partial class. Every lookup is checked for Success, and lookups that
' must name one record are also checked for IsSingleRow, throwing CacheItemException otherwise;
' sections already added to _report before such a throw are not removed here.
Imports System.Drawing

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Resources
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

#Region "Members and Constructors"

#End Region

        ''' <summary>
        ''' Writes the state tax payment block. Whether it appears depends on question screen 84,
        ''' not on the payment list. A return with that screen answered but no usable payment rows
        ''' still gets the heading with nothing under it.
        ''' </summary>
        Private Sub TaxReturn_USStateTaxPaidGrid()

            Dim cachedItem As CacheItem

            cachedItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing,
                                                                     _taxReturnID,
                                                                     84,
                                                                     Nothing)
            ' A failed lookup aborts by exception. Only a successful but empty result is treated
            ' as the screen not being used, and in that case nothing, not even the heading, is
            ' written.
            If cachedItem.Success = False Then Throw New CacheItemException(cachedItem, False, False)

            If cachedItem.IsEmpty = True Then
                'do nothing
            Else

                'get the silo data
                Dim screenData As CacheItem
                ' Fetches the summary list of state payments for this return. Its rows only supply
                ' payment IDs; each full payment record is fetched separately inside the loop.
                screenData = RENNONOR.DataLayer.TaxPayment_USStateSimpleList.Get(_taxReturnID,
                                                                             Nothing)
                If screenData.Success = False Then Throw New CacheItemException(screenData, False, False)

                ' The heading is added before the loop. It therefore appears even when the list
                ' has no rows or every row lacks a payment ID.
                _report.AddTextSection("US State Tax Payment or Refund Details", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.HorizontalSingle)

                'loop through the data
                For Each detailRow As DataRow In screenData.Data.Rows

                    Dim srcTaxPaymentID As Integer?
                    srcTaxPaymentID = detailRow.Field(Of Integer?)(TaxPayment_USStateSimpleList.Fields.TAXPAYMENTID)

                    ' Rows without a payment ID are skipped entirely, including the spacer and
                    ' separator line that otherwise close each entry.
                    If srcTaxPaymentID.HasValue = True Then

                        'get a row
                        Dim ri As CacheItem
                        ' Loads the full payment record. The ID passed is the same row value just
                        ' confirmed to have a value.
                        ri = RENNONOR.DataLayer.TaxPayment.[Get](detailRow.Field(Of Integer?)(TaxPayment_USStateSimpleList.Fields.TAXPAYMENTID),
                                                             Nothing)
                        If ri.Success = False Then Throw New CacheItemException(ri, False, False)
                        ' A payment ID that resolves to zero or several records is an error. The
                        ' True second argument sets this single-row failure apart from the Success
                        ' failure above; the same split recurs for every lookup below.
                        If ri.IsSingleRow = False Then Throw New CacheItemException(ri, True, False)

                        Dim tjsTypeID As Integer?
                        ' Each optional field from here on follows one pattern: a null value
                        ' produces no section at all. An entry can therefore show anywhere from
                        ' zero to six caption/value pairs: type, state, date, payment type, amount
                        ' and payment basis.
                        tjsTypeID = ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.TSJTYPEID)
                        If tjsTypeID.HasValue = True Then

                            ' The caption and value paragraphs are collected in this section and
                            ' added to _report only after both exist. A lookup failure between
                            ' them therefore leaves no half-filled section in the report.
                            Dim tjstSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ' The caption is resolved from screen control 44622 together with the
                            ' return's shared context fields. Every caption in this file passes
                            ' those same fields in the same order.
                            tjstSection.AddParagraph(CaptionHelper.GetScreenControlCaption(44622,
                                                                                              _clientID,
                                                                                              _taxReturnTypeID,
                                                                                              _taxYear,
                                                                                              _inclSpouse_IsYes,
                                                                                              _workflowTypeID,
                                                                                              True,
                                                                                              Nothing,
                                                                                              Nothing), False, Nothing, Nothing, False, False)
                            'cache tjstype via data layer
                            Dim c As CacheItem
                            ' The stored type ID is looked up for its display name. A missing or
                            ' duplicated type record throws even though the ID itself was present
                            ' on the payment.
                            c = RENNONOR.DataLayer.TSJType.Get(ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.TSJTYPEID),
                                                    False,
                                                    Nothing)
                            If c.Success = False Then Throw New CacheItemException(c, False, False)
                            If c.IsSingleRow = False Then Throw New CacheItemException(c, True, False)

                            ' The value paragraph passes True as its second argument, where the
                            ' caption passes False. Every caption/value pair in this file follows
                            ' that split.
                            tjstSection.AddParagraph(c.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)

                            ' Every section and text section in this file is followed by a
                            ' HorizontalSingle spacer.
                            _report.AddSection(tjstSection, SpacerType.HorizontalSingle)

                        End If

                        ' The state section uses the same caption-then-name pattern, with caption
                        ' control 37142 and the name looked up through USState by the record's
                        ' state ID.
                        If ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.USSTATEID).HasValue = True Then

                            Dim ussSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ussSection.AddParagraph(CaptionHelper.GetScreenControlCaption(37142,
                                                                                              _clientID,
                                                                                              _taxReturnTypeID,
                                                                                              _taxYear,
                                                                                              _inclSpouse_IsYes,
                                                                                              _workflowTypeID,
                                                                                              True,
                                                                                              Nothing,
                                                                                              Nothing), False, Nothing, Nothing, False, False)
                            'cache ussresult via data layer
                            Dim s As CacheItem
                            s = RENNONOR.DataLayer.USState.Get(ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.USSTATEID),
                                                            False,
                                                            Nothing)
                            If s.Success = False Then Throw New CacheItemException(s, False, False)
                            If s.IsSingleRow = False Then Throw New CacheItemException(s, True, False)

                            ussSection.AddParagraph(s.Data.Rows(0).Field(Of String)(USState.Fields.USSTATENAME), True, Nothing, Nothing, False, False)

                            _report.AddSection(ussSection, SpacerType.HorizontalSingle)

                        End If

                        ' The date needs no lookup table. Its value is converted with CStr and
                        ' handed over with a pattern of two-digit day, abbreviated month name and
                        ' four-digit year.
                        If ri.Data.Rows(0).Field(Of Date?)(TaxPayment.Fields.TAXDATE).HasValue = True Then

                            Dim taxPaymentTaxDateSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                            taxPaymentTaxDateSection.AddParagraph(CaptionHelper.GetScreenControlCaption(37139,
                                                                                                                _clientID,
                                                                                                                _taxReturnTypeID,
                                                                                                                _taxYear,
                                                                                                                _inclSpouse_IsYes,
                                                                                                                _workflowTypeID,
                                                                                                                True,
                                                                                                                Nothing,
                                                                                                                Nothing), False, Nothing, Nothing, False, False)

                            ' Unlike the other value paragraphs, this one passes True as its last
                            ' argument. The amount paragraph below instead passes True as its
                            ' fifth argument.
                            taxPaymentTaxDateSection.AddParagraph(CStr(ri.Data.Rows(0).Field(Of Date?)(TaxPayment.Fields.TAXDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                            _report.AddSection(taxPaymentTaxDateSection, SpacerType.HorizontalSingle)

                        End If

                        ' The payment type section takes its caption from control 47174 and its
                        ' name from TaxPaymentType, again requiring exactly one matching record.
                        If ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.TAXPAYMENTTYPEID).HasValue = True Then

                            Dim taxPaymentTypeSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                            taxPaymentTypeSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47174,
                                                                                                             _clientID,
                                                                                                             _taxReturnTypeID,
                                                                                                             _taxYear,
                                                                                                             _inclSpouse_IsYes,
                                                                                                             _workflowTypeID,
                                                                                                             True,
                                                                                                             Nothing,
                                                                                                             Nothing), False, Nothing, Nothing, False, False)

                            'cache pttypeID via data layer
                            Dim pt As CacheItem
                            pt = RENNONOR.DataLayer.TaxPaymentType.Get(ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.TAXPAYMENTTYPEID),
                                                                   Nothing)
                            If pt.Success = False Then Throw New CacheItemException(pt, False, False)
                            If pt.IsSingleRow = False Then Throw New CacheItemException(pt, True, False)

                            taxPaymentTypeSection.AddParagraph(pt.Data.Rows(0).Field(Of String)(TaxPaymentType.Fields.TAXPAYMENTTYPENAME), True, Nothing, Nothing, False, False)

                            _report.AddSection(taxPaymentTypeSection, SpacerType.HorizontalSingle)

                        End If

                        ' The amount is shown directly from the record's decimal value, with no
                        ' name lookup.
                        If ri.Data.Rows(0).Field(Of Decimal?)(TaxPayment.Fields.TAXAMT).HasValue = True Then

                            Dim amtSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                            amtSection.AddParagraph(CaptionHelper.GetScreenControlCaption(37137,
                                                                                              _clientID,
                                                                                              _taxReturnTypeID,
                                                                                              _taxYear,
                                                                                              _inclSpouse_IsYes,
                                                                                              _workflowTypeID,
                                                                                              True,
                                                                                              Nothing,
                                                                                              Nothing), False, Nothing, Nothing, False, False)

                            ' The pattern ###,0.00 groups thousands and keeps two decimals. For
                            ' example, 1234.5 reads as 1,234.50 and 0 reads as 0.00, because the 0
                            ' placeholder forces a leading digit.
                            amtSection.AddParagraph(CStr(ri.Data.Rows(0).Field(Of Decimal?)(TaxPayment.Fields.TAXAMT).Value), True, Nothing, "{0:###,0.00}", True, False)

                            _report.AddSection(amtSection, SpacerType.HorizontalSingle)

                        End If

                        ' The payment basis section takes its caption from control 47173 and
                        ' resolves the name through PaymentBasisType, which takes two trailing
                        ' Nothing arguments here.
                        If ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.PAYMENTBASISTYPEID).HasValue = True Then

                            Dim paymentBasisSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            paymentBasisSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47173,
                                                                                              _clientID,
                                                                                              _taxReturnTypeID,
                                                                                              _taxYear,
                                                                                              _inclSpouse_IsYes,
                                                                                              _workflowTypeID,
                                                                                              True,
                                                                                              Nothing,
                                                                                              Nothing), False, Nothing, Nothing, False, False)

                            'cache payment basis type via data layer
                            Dim pb As CacheItem
                            pb = RENNONOR.DataLayer.PaymentBasisType.Get(ri.Data.Rows(0).Field(Of Integer?)(TaxPayment.Fields.PAYMENTBASISTYPEID),
                                                                   Nothing,
                                                                   Nothing)
                            If pb.Success = False Then Throw New CacheItemException(pb, False, False)
                            If pb.IsSingleRow = False Then Throw New CacheItemException(pb, True, False)

                            paymentBasisSection.AddParagraph(pb.Data.Rows(0).Field(Of String)(PaymentBasisType.Fields.PAYMENTBASISTYPENAME), True, Nothing, Nothing, False, False)

                            _report.AddSection(paymentBasisSection, SpacerType.HorizontalSingle)

                        End If

                        'add a line
                        _report.AddVerticalSpacerSection(1,
                                                       Nothing,
                                                       False)

                        ' The spacer above is added after every entry that had a payment ID. The
                        ' vertical line is added only when GeneralHelpers.IsNotLast returns True
                        ' for the current row.
                        If GeneralHelpers.IsNotLast(detailRow) = True Then _report.AddVerticalLineSection()

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Writes the child care expense block, gated by question screen 13. Unlike the payment
        ''' block, it expects exactly one TaxReturn_DependentExpense record and renders only its Y/N
        ''' answer plus a fixed view caption.
        ''' </summary>
        Private Sub TaxReturn_DependentExpense()

            Dim cachedItem As CacheItem

            cachedItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.[Get](Nothing,
                                                                       _taxReturnID,
                                                                       13,
                                                                       Nothing)
            If cachedItem.Success = False Then Throw New CacheItemException(cachedItem, False, False)

            ' hasAnswers starts as False and is set only when the Y/N answer ID is present. It
            ' then decides whether the "No answers provided" text is written.
            Dim hasAnswers As Boolean

            If cachedItem.IsEmpty = True Then
                'no answers
            Else

                ' The heading is written before the dependent expense record is validated. A
                ' missing or duplicate record therefore throws after the heading is already on
                ' _report.
                _report.AddTextSection("Child Care Expenses", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.HorizontalSingle)

                Dim cachedScreenData As CacheItem
                cachedScreenData = RENNONOR.DataLayer.TaxReturn_DependentExpense.Get(_taxReturnID,
                                                                                 Nothing)
                If cachedScreenData.Success = False Then Throw New CacheItemException(cachedScreenData, False, False)
                ' Both zero rows and more than one row fail here, so the Rows(0) reads below
                ' always see the one record.
                If cachedScreenData.IsSingleRow = False Then Throw New CacheItemException(cachedScreenData, True, False)

                ' A null answer ID leaves hasAnswers False and skips the answer section, but the
                ' rest of the block still renders.
                If cachedScreenData.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_DependentExpense.Fields.DEPENDENTEXPENSEYNANSWERID).HasValue = True Then

                    Dim section As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    hasAnswers = True

                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(36847,
                                                                                _clientID,
                                                                                _taxReturnTypeID,
                                                                                _taxYear,
                                                                                _inclSpouse_IsYes,
                                                                                _workflowTypeID,
                                                                                True,
                                                                                Nothing,
                                                                                Nothing), False, Nothing, Nothing, False, False)

                    Dim cachedControlItem As CacheItem
                    ' The answer ID is passed as the second argument here, not the first as in the
                    ' other lookups. A successful result must be a single row whose name becomes
                    ' the value paragraph.
                    cachedControlItem = RENNONOR.DataLayer.YNAnswer.Get(False,
                                                                    cachedScreenData.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_DependentExpense.Fields.DEPENDENTEXPENSEYNANSWERID),
                                                                    False,
                                                                    Nothing)
                    If cachedControlItem.Success = False Then Throw New CacheItemException(cachedControlItem, False, False)
                    If cachedControlItem.IsSingleRow = False Then Throw New CacheItemException(cachedControlItem, True, False)

                    section.AddParagraph(cachedControlItem.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                    _report.AddSection(section, SpacerType.HorizontalSingle)

                End If

                ' This caption comes from GetViewCellCaption with ID 34320 rather than from a
                ' screen control caption. It is added whether or not an answer exists, and always
                ' after the answer section.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34320,
                                                                             _clientID,
                                                                             _taxReturnTypeID,
                                                                             _taxYear,
                                                                             _inclSpouse_IsYes,
                                                                             _workflowTypeID,
                                                                             True,
                                                                             Nothing,
                                                                             Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.HorizontalSingle)

                ' Traced order, when the answer ID is null: heading, the 34320 caption, then "No
                ' answers provided". When an answer ID is present: heading, the answer pair, then
                ' the 34320 caption, with no fallback text.
                If hasAnswers = False Then
                    _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.HorizontalSingle)
                End If

                ' This closing spacer is added in both cases above. It is skipped only when screen
                ' 13 is empty, because then the whole block is skipped.
                _report.AddVerticalSpacerSection(1,
                                   Nothing,
                                   False)

            End If

        End Sub

    End Class

End Namespace
