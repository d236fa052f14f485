' Builds the "Gifts from a Foreign Entity" details part of the data-submission report by appending
' sections to the shared _report object. It runs only when the question-screen read for this
' return (key 28) returns data. It then walks a simple list of gift ids, loads each full gift row
' and emits one caption-and-value section for every populated field. Lookup ids (type, currency,
' corporate type) are resolved to display text through further data-layer reads. Every read throws
' CacheItemException on failure, so one bad lookup stops the whole report build rather than
' leaving a silent gap.
Imports System.Drawing
Imports TELRAREL.Common.Generic
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Extensions
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport


        ''' <summary>
        ''' Reads _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and
        ''' _workflowTypeID from the partial class, so these must be set before it runs. Its output
        ''' is appended in call order, so where it is called decides where the block appears in the
        ''' report.
        ''' </summary>
        Private Sub TaxReturn_GiftFromCorpGrid()
            '' First ensure there are gifts to listi
            Dim cTR_QS_Check As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 28)
            If Not cTR_QS_Check.Success Then Throw New CacheItemException(cTR_QS_Check)
            ' An empty question-screen result skips everything, including the heading, so a return
            ' with no answer there gets no gift section at all.
            If Not cTR_QS_Check.IsEmpty Then
                Dim cList As CacheItem = RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.Get(_taxReturnID)
                If Not cList.Success Then Throw New CacheItemException(cList)

                ' The heading is added once, before the loop. It still appears when the list is
                ' empty or every row lacks a gift id.
                _report.AddTextSection("Gifts from a Foreign Entity - Details", , AlignmentH.Left, AbstractBorderType.Top, True, False, 10, Color.Black, Color.LightGray, False, False, False)
                '' Gift List -----------------------------------------------------------------------------------
                For Each r As DataRow In cList.Data.Rows
                    ' A null id skips the row completely: no fields, no disclaimer, no spacer or
                    ' separator.
                    Dim taxGiftId As Integer? = r.Field(Of Integer?)(Silos.TaxGift_FromCorpSimpleList.Fields.TAXGIFTID)
                    If taxGiftId.HasValue Then
                        Dim cTG As CacheItem = RENNONOR.DataLayer.TaxGift.Get(taxGiftId)
                        If Not cTG.Success Then Throw New CacheItemException(cTG)
                        ' The gift read must return exactly one row, because every field below
                        ' reads Rows(0). Zero or several rows throw through the two-argument
                        ' exception constructor.
                        If Not cTG.IsSingleRow Then Throw New CacheItemException(cTG, True)
                        ' Each field block uses the same pattern. Test for a value, then build a
                        ' NonBreakingTextSection with a caption paragraph followed by a value
                        ' paragraph. Add it with no spacer so the blocks stack directly under one
                        ' another.
                        If cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TSJTYPEID).HasValue Then
                            Dim tsjSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            ' Caption wording comes from CaptionHelper keyed by the numeric
                            ' control id plus client, return type, year, spouse flag and workflow
                            ' type. The same field can therefore be labelled differently on
                            ' different returns.
                            tsjSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47055, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The gift row stores only the id, so a second read turns it into the
                            ' display name. That read must also yield exactly one row.
                            Dim cTsjType As CacheItem = RENNONOR.DataLayer.TSJType.Get(cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TSJTYPEID))
                            If Not cTsjType.Success Then Throw New CacheItemException(cTsjType)
                            If Not cTsjType.IsSingleRow Then Throw New CacheItemException(cTsjType, True)
                            tsjSection.AddParagraph(cTsjType.Data.Rows(0).Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME), True)
                            _report.AddSection(tsjSection, SpacerType.None)
                        End If
                        If cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.CURRENCYID).HasValue Then
                            Dim currSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            currSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47042, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The variable name cTsjType is reused here for the currency read.
                            ' Each declaration is local to its own If block, so the two do not
                            ' clash.
                            Dim cTsjType As CacheItem = RENNONOR.DataLayer.Currency.Get(cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.CURRENCYID))
                            If Not cTsjType.Success Then Throw New CacheItemException(cTsjType)
                            If Not cTsjType.IsSingleRow Then Throw New CacheItemException(cTsjType, True)
                            currSection.AddParagraph(cTsjType.Data.Rows(0).Field(Of String)(Silos.Currency.Fields.CURRENCYCODE), True)
                            _report.AddSection(currSection, SpacerType.None)
                        End If
                        If cTG.Data.Rows(0).Field(Of Decimal?)(Silos.TaxGift.Fields.GIFTAMT).HasValue Then
                            Dim amtSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            amtSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47044, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' "{0:###,0.00}" groups thousands and always shows two decimals, with
                            ' a leading zero kept by the 0. For example, 1234.5 becomes "1,234.50"
                            ' and 0.5 becomes "0.50".
                            amtSection.AddParagraph(cTG.Data.Rows(0).Field(Of Decimal?)(Silos.TaxGift.Fields.GIFTAMT).Value, True, , "{0:###,0.00}", True)
                            _report.AddSection(amtSection, SpacerType.None)
                        End If
                        If cTG.Data.Rows(0).Field(Of DateTime?)(Silos.TaxGift.Fields.GIFTDATE).HasValue Then
                            Dim gdSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            gdSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47045, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' "{0:dd MMM yyyy}" gives a two-digit day, an abbreviated month name
                            ' and a four-digit year. The positional flags passed here differ from
                            ' the decimal call above.
                            gdSection.AddParagraph(cTG.Data.Rows(0).Field(Of DateTime?)(Silos.TaxGift.Fields.GIFTDATE).Value, True, , "{0:dd MMM yyyy}", , True)
                            _report.AddSection(gdSection, SpacerType.None)
                        End If
                        ' String fields are tested only against Nothing. An empty string still
                        ' produces a section, with a caption and a blank value.
                        If Not cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTDESC) Is Nothing Then
                            Dim gdSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            gdSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47046, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            gdSection.AddParagraph(cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTDESC), True)
                            _report.AddSection(gdSection, SpacerType.None)
                        End If
                        If Not cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTTOFROMTEXT) Is Nothing Then
                            Dim frSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            frSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47048, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            frSection.AddParagraph(cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTTOFROMTEXT), True)
                            _report.AddSection(frSection, SpacerType.None)
                        End If
                        If cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.GIFTCORPTYPEID).HasValue Then
                            Dim gctSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            gctSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49726, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            ' The corporate-type id is resolved the same way as the type and
                            ' currency ids. A lookup that fails or does not return a single row
                            ' throws.
                            Dim cGT As CacheItem = RENNONOR.DataLayer.GiftCorpType.Get(cTG.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.GIFTCORPTYPEID))
                            If Not cGT.Success Then Throw New CacheItemException(cGT)
                            If Not cGT.IsSingleRow Then Throw New CacheItemException(cGT, True)
                            gctSection.AddParagraph(cGT.Data.Rows(0).Field(Of String)(Silos.GiftCorpType.Fields.GIFTCORPTYPENAME), True)
                            _report.AddSection(gctSection, SpacerType.None)
                        End If
                        If Not cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTREASONTEXT) Is Nothing Then
                            Dim rtSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            rtSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47047, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                            rtSection.AddParagraph(cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTREASONTEXT), True)
                            _report.AddSection(rtSection, SpacerType.None)
                        End If
                        If Not cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT) Is Nothing Then
                            Dim rdSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            ' Blue is passed to both the caption and the value. This visually
                            ' groups the exchange-rate and US-dollar lines with the blue
                            ' disclaimer added below.
                            rdSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47435, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                            rdSection.AddParagraph(cTG.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT), True, Color.Blue)
                            _report.AddSection(rdSection, SpacerType.None)
                        End If
                        ' The US-dollar amount is shown exactly as stored on the gift row. No
                        ' conversion is computed in this method.
                        If cTG.Data.Rows(0).Field(Of Decimal?)(Silos.TaxGift.Fields.USDGIFTAMT).HasValue Then
                            Dim gaSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False)
                            gaSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47436, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
                            ' This uses the same two-decimal, thousands-grouped format as the
                            ' original amount, plus the blue colour argument.
                            gaSection.AddParagraph(cTG.Data.Rows(0).Field(Of Decimal?)(Silos.TaxGift.Fields.USDGIFTAMT).Value, True, Color.Blue, "{0:###,0.00}", True)
                            _report.AddSection(gaSection, SpacerType.None)
                        End If
                        ' The disclaimer is added for every gift that has an id, even when neither
                        ' the exchange-rate text nor the US-dollar amount was present.
                        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , AlignmentH.Left, AbstractBorderType.Top, , , , Color.Blue)
                        _report.AddVerticalSpacerSection(1)
                        ' The line separator depends on whether GeneralHelpers.IsNotLast reports r
                        ' as the last list row, not on whether a later row has an id. If the final
                        ' row lacks an id, the gift before it still gets a trailing line.
                        If GeneralHelpers.IsNotLast(r) Then _report.AddVerticalLineSection()
                    End If
                Next
            End If
        End Sub


    End Class
End Namespace
