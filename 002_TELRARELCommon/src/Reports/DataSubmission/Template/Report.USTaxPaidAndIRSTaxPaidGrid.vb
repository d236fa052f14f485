' Renders two parts of a tax return data-submission report into the shared _report: a block of US
' tax payment answers and a list of IRS tax payment details. Each method first asks
' DataLayer.TaxReturn_QuestionScreen about one screen of _taxReturnID and writes nothing when that
' result is empty. For each non-null field it builds a NonBreakingTextSection holding a caption
' from CaptionHelper and the answer, turns lookup IDs into names through further DataLayer calls,
' and appends the section to _report. A failed lookup, or one that must return one row and does
' not, throws CacheItemException and stops the rendering. Both methods read _clientID,
' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID, so those fields must be set
' first.
Imports System.Drawing
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Tax Return - US Tax Paid"
        ''' <summary>
        ''' Writes a heading, up to four caption and answer pairs in a fixed order, a closing
        ''' view-cell caption, a placeholder when no pair was printed, and a spacer.
        ''' </summary>
        Private Sub TaxReturn_USTaxPaid()
            ' Any of the four field blocks sets this flag. It is read only after all four have
            ' run.
            Dim isSubCatPrinted As Boolean = False

            '' get screen control
            Dim screenControlCacheItem = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 82)
            ' A failed lookup is fatal and is not taken to mean "not reported on". Only a
            ' successful but empty result skips the block.
            If Not screenControlCacheItem.Success Then Throw New Structures.CacheItemException(screenControlCacheItem)

            ' An empty result skips everything below, the heading included.
            If Not screenControlCacheItem.IsEmpty Then ''reported on
                _report.AddTextSection("US Tax Payments", , , , True, , 10.0, Color.Black, Color.LightGray)

                Dim tmp = DataLayer.TaxReturn_USTaxPaid.Get(_taxReturnID)
                If Not tmp.Success Then Throw New Structures.CacheItemException(tmp)
                ' Each return must have exactly one USTaxPaid row. Zero rows or several rows
                ' throw, using the two-argument form of the exception.
                If Not tmp.IsSingleRow Then Throw New Structures.CacheItemException(tmp, True)

                Dim row = tmp.Data.Rows(0)

                ' A null ID skips the whole pair, so an unanswered question gets no caption and no
                ' blank answer.
                If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXYNANSWERID) IsNot Nothing Then
                    Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                    isSubCatPrinted = True

                    '' caption
                    cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(36926, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                    ' The stored answer ID is looked up so that the printed answer is its
                    ' YNANSWERNAME text, not the number.
                    Dim ci As DAL.Framework.CacheItem = DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXYNANSWERID), False)
                    If Not ci.Success Then Throw New Structures.CacheItemException(ci)
                    If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

                    cntr.AddParagraph(ci.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME))

                    '' add section
                    _report.AddSection(cntr)
                End If

                ' This block follows the same pattern as the one above for the IRSYNANSWERID
                ' field. It has its own caption and its own section.
                If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.IRSYNANSWERID) IsNot Nothing Then
                    Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                    isSubCatPrinted = True

                    '' caption
                    cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(36923, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                    Dim ci As DAL.Framework.CacheItem = DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.IRSYNANSWERID), False)
                    If Not ci.Success Then Throw New Structures.CacheItemException(ci)
                    If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

                    cntr.AddParagraph(ci.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME))

                    '' add section
                    _report.AddSection(cntr)
                End If

                ' This block follows the same pattern for USSTATETAXYNANSWERID. Its pair is
                ' printed after the IRS pair when both are present.
                If row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USSTATETAXYNANSWERID) IsNot Nothing Then
                    Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                    isSubCatPrinted = True

                    '' caption
                    cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(36925, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                    Dim ci As DAL.Framework.CacheItem = DataLayer.YNAnswer.Get(False, row.Field(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USSTATETAXYNANSWERID), False)
                    If Not ci.Success Then Throw New Structures.CacheItemException(ci)
                    If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

                    cntr.AddParagraph(ci.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME))

                    '' add section
                    _report.AddSection(cntr)
                End If

                ' This field is a decimal amount, so the value is printed directly instead of
                ' going through a lookup. It is turned into text with CStr and passed to
                ' AddParagraph along with a format pattern.
                If row.Field(Of Decimal?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXPRIORYEAROVERPAYMENTAMT) IsNot Nothing Then
                    Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                    isSubCatPrinted = True

                    '' caption
                    cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(53334, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                    '' answer
                    cntr.AddParagraph(CStr(row.Field(Of Decimal?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXPRIORYEAROVERPAYMENTAMT).Value), True, Nothing, "{0:###,0.###}", True)

                    '' add section
                    _report.AddSection(cntr)
                End If

                ' This caption is added after the pairs whether or not any were printed. It
                ' therefore comes before the "No answers provided" placeholder.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34162, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10.0, , , True)

                '' Add empty section if nothing printed
                If Not isSubCatPrinted Then
                    ' This line runs only when all four fields were null.
                    _report.AddTextSection("No answers provided")
                End If

                '' add spacer
                _report.AddVerticalSpacerSection(1)


            End If
        End Sub
#End Region

#Region "Tax Return - IRS Tax Payment Grid"
        ''' <summary>
        ''' For each payment ID in the IRS list, loads the full TaxPayment row and prints up to four
        ''' caption and answer pairs, then a spacer, with a dividing line between payments.
        ''' </summary>
        Private Sub TaxReturn_IRSTaxPaidGrid()

            '' get screen control
            Dim screenControlCacheItem = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 83)
            If Not screenControlCacheItem.Success Then Throw New Structures.CacheItemException(screenControlCacheItem)

            ' As in the first method, an empty result means this screen was not reported on.
            ' Nothing is written, not even the heading.
            If Not screenControlCacheItem.IsEmpty Then ''reported on

                ' Unlike the first method there is no IsSingleRow check here, because the list may
                ' hold any number of rows. With zero rows only the heading is written.
                Dim cacheItem = DataLayer.TaxPayment_IRSSimpleList.Get(_taxReturnID)
                If Not cacheItem.Success Then Throw New Structures.CacheItemException(cacheItem)

                ' add section header
                _report.AddTextSection("IRS Tax Payment Details", , , , True, , 10.0, Color.Black, Color.LightGray)

                '' loop rows
                For Each row As DataRow In cacheItem.Data.Rows
                    ' get row Data id
                    Dim taxPaymentID = row.Field(Of Integer?)(DAL.Silos.TaxPayment_IRSSimpleList.Fields.TAXPAYMENTID)

                    ' A row with a null payment ID is skipped entirely, including its spacer and
                    ' divider.
                    If taxPaymentID IsNot Nothing Then
                        Dim taxPaymentCacheItem = DataLayer.TaxPayment.Get(taxPaymentID)
                        If Not taxPaymentCacheItem.Success Then Throw New Structures.CacheItemException(taxPaymentCacheItem)
                        ' Each listed ID must match exactly one TaxPayment row, or the whole
                        ' report fails.
                        If Not taxPaymentCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(taxPaymentCacheItem, True)

                        ' A null TSJTYPEID skips this pair. Otherwise the ID is looked up and its
                        ' TSJTYPENAME is printed.
                        If taxPaymentCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID) IsNot Nothing Then
                            Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                            '' caption
                            cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(47169, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                            '' answer
                            Dim ci As DAL.Framework.CacheItem = DataLayer.TSJType.Get(taxPaymentCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID), False)
                            If Not ci.Success Then Throw New Structures.CacheItemException(ci)
                            If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

                            cntr.AddParagraph(ci.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME))

                            '' add section
                            _report.AddSection(cntr)
                        End If

                        ' The date is turned into text with CStr and passed with the "dd MMM yyyy"
                        ' pattern. It also uses different trailing flags from the two amount
                        ' fields.
                        If taxPaymentCacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxPayment.Fields.TAXDATE) IsNot Nothing Then
                            Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                            '' caption
                            cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(47159, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                            '' answer
                            cntr.AddParagraph(CStr(taxPaymentCacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxPayment.Fields.TAXDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                            '' add section
                            _report.AddSection(cntr)
                        End If

                        ' This amount pattern keeps two fixed decimals. The prior-year overpayment
                        ' above uses up to three optional decimals instead.
                        If taxPaymentCacheItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT) IsNot Nothing Then
                            Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                            '' caption
                            cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(47157, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                            '' answer
                            cntr.AddParagraph(CStr(taxPaymentCacheItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT).Value), True, Nothing, "{0:###,0.00}", True)

                            '' add section
                            _report.AddSection(cntr)
                        End If

                        ' PaymentBasisType.Get is called with the ID alone, without the trailing
                        ' False that the other lookups pass. The printed answer is
                        ' PAYMENTBASISTYPENAME.
                        If taxPaymentCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.PAYMENTBASISTYPEID) IsNot Nothing Then
                            Dim cntr = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                            '' caption
                            cntr.AddParagraph(CaptionHelper.GetScreenControlCaption(47167, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)

                            '' answer
                            Dim ci As DAL.Framework.CacheItem = DataLayer.PaymentBasisType.Get(taxPaymentCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.PAYMENTBASISTYPEID))
                            If Not ci.Success Then Throw New Structures.CacheItemException(ci)
                            If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

                            cntr.AddParagraph(ci.Data.Rows(0).Field(Of String)(DAL.Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME))

                            '' add section
                            _report.AddSection(cntr)
                        End If

                        '' add spacer
                        _report.AddVerticalSpacerSection(1)

                        ' The spacer above is added for every payment that was processed. The line
                        ' is added only when GeneralHelpers.IsNotLast returns true for this row.
                        If GeneralHelpers.IsNotLast(row) Then
                            _report.AddVerticalLineSection()
                        End If

                    End If


                Next

            End If
        End Sub
#End Region

    End Class
End Namespace
