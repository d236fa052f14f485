' Adds two titled blocks to the shared _report for the current tax return: one for PFIC sales and
' one for life insurance. Each method first looks up a TaxReturn_QuestionScreen entry for
' _taxReturnID and returns with no output when that lookup is empty. After that it writes a grey
' heading and then one NonBreakingTextSection per populated field, each pairing a CaptionHelper
' caption with the stored value. Captions depend on the client, return type, year, spouse and
' workflow fields held by the class, so those must be set before either method runs. Any failed
' cache lookup, or a detail lookup that does not return exactly one row, throws CacheItemException
' and aborts the report.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports.DataSubmission.fonts
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements IReport


#Region " Outstanding Details "

    ''' <summary>
    ''' Outputs one block of caption/value sections for each sale listed for the return, separating
    ''' consecutive sales with a spacer and a horizontal line.
    ''' </summary>
    Private Sub TaxReturn_PFICSaleGrid()

        ' Pull the TaxReturn_QuestionScreen to determine the answer
        Dim trqsCI As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 145, Nothing)
        ' A failed lookup throws, but an empty one exits quietly before the heading is written, so
        ' no PFIC heading appears at all.
        If trqsCI.Success = False Then Throw New CacheItemException(trqsCI, False, False)
        If trqsCI.IsEmpty Then Exit Sub

        'Get the TaxPFIC rows
        Dim tpbCI As CacheItem = RENNONOR.DataLayer.TaxPFICSale_SimpleList.Get(Nothing, _taxReturnID, Nothing)
        ' Only failure is checked here, so an empty list still produces the heading below with no
        ' sales under it.
        If tpbCI.Success = False Then Throw New CacheItemException(tpbCI, False, False)

        ' Output the section
        _report.AddTextSection("PFIC Sale Details",
                              Nothing, AlignmentH.Left, , True, False,
                              10,
                              Color.Black,
                              Color.LightGray,
                              False, False, False, 0, Nothing)

        For Each dr As DataRow In tpbCI.Data.Rows
            ' Rows without a sale id are skipped entirely: no fields, no spacer and no separator
            ' are output for them.
            If dr.Field(Of Integer?)(TaxPFICSale_SimpleList.Fields.TAXPFICSALEID).HasValue = False Then Continue For

            ' Each listed row is fetched again by id to get the full sale record, which makes one
            ' cache lookup per sale.
            Dim tpb2CI As CacheItem = RENNONOR.DataLayer.TaxPFICSale.Get(dr.Field(Of Integer?)(TaxPFICSale_SimpleList.Fields.TAXPFICSALEID), Nothing)
            If tpb2CI.Success = False Then Throw New CacheItemException(tpb2CI, False, False)
            ' A missing or duplicated sale record is treated as an error, so the whole report
            ' stops instead of showing partial data.
            If tpb2CI.IsSingleRow = False Then Throw New CacheItemException(tpb2CI, True, False)

            ' Each field block is added only when its value is present, so a sale with no
            ' populated fields contributes just the spacer and line.
            If tpb2CI.Data.Rows(0).Field(Of String)(TaxPFICSale.Fields.TAXPFICFULLNAME) IsNot Nothing Then
                Dim nbtsFullName As New NonBreakingTextSection(_report.PageType)

                ' The first paragraph is the caption and the second is the value. This
                ' caption-then-value order, with False then True as the second argument, is
                ' repeated in every block below.
                nbtsFullName.AddParagraph(CaptionHelper.GetScreenControlCaption(48212, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                nbtsFullName.AddParagraph(tpb2CI.Data.Rows(0).Field(Of String)(TaxPFICSale.Fields.TAXPFICFULLNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(nbtsFullName)
            End If

            If tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.SALENOOFUNITS).HasValue Then
                Dim nbtsNoOfUnits As New NonBreakingTextSection(_report.PageType)

                nbtsNoOfUnits.AddParagraph(CaptionHelper.GetScreenControlCaption(48128, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                ' The value is converted with CStr before it is passed with a pattern that groups
                ' thousands and allows up to three decimals, which would show 1234.5 as 1,234.5.
                nbtsNoOfUnits.AddParagraph(CStr(tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.SALENOOFUNITS).Value), True, Nothing, "{0:###,0.###}", True, False)

                _report.AddSection(nbtsNoOfUnits)
            End If

            If tpb2CI.Data.Rows(0).Field(Of Integer?)(TaxPFICSale.Fields.SOLDINFULLYNANSWERID).HasValue Then
                Dim nbtsIsSoldInFullDuringTheYear As New NonBreakingTextSection(_report.PageType)

                nbtsIsSoldInFullDuringTheYear.AddParagraph(CaptionHelper.GetScreenControlCaption(48130, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                ' The stored yes/no id is resolved to its display name. If this lookup throws, the
                ' sections already added for this sale stay in the report.
                Dim ynCI As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, tpb2CI.Data.Rows(0).Field(Of Integer?)(TaxPFICSale.Fields.SOLDINFULLYNANSWERID), False, Nothing)
                If ynCI.Success = False Then Throw New CacheItemException(ynCI, False, False)
                If ynCI.IsSingleRow = False Then Throw New CacheItemException(ynCI, True, False)
                nbtsIsSoldInFullDuringTheYear.AddParagraph(ynCI.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                _report.AddSection(nbtsIsSoldInFullDuringTheYear)
            End If

            If tpb2CI.Data.Rows(0).Field(Of DateTime?)(TaxPFICSale.Fields.SALEDATE).HasValue Then
                Dim nbtsSaleDate As New NonBreakingTextSection(_report.PageType)

                nbtsSaleDate.AddParagraph(CaptionHelper.GetScreenControlCaption(48127, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                ' The pattern here gives a two-digit day, an abbreviated month name and a
                ' four-digit year. Note that the last flag is True here, whereas the numeric
                ' fields set the fifth one instead.
                nbtsSaleDate.AddParagraph(CStr(tpb2CI.Data.Rows(0).Field(Of DateTime?)(TaxPFICSale.Fields.SALEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                _report.AddSection(nbtsSaleDate)
            End If

            If tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.SALEVALUE).HasValue Then
                Dim nbtsSaleValue As New NonBreakingTextSection(_report.PageType)

                nbtsSaleValue.AddParagraph(CaptionHelper.GetScreenControlCaption(48129, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                ' The monetary pattern always gives two decimals, so 1234.5 would be shown as
                ' 1,234.50. The purchase value below uses the same pattern.
                nbtsSaleValue.AddParagraph(CStr(tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.SALEVALUE).Value), True, Nothing, "{0:###,0.00}", True, False)

                _report.AddSection(nbtsSaleValue)
            End If

            If tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.PURCHASEVALUE).HasValue Then
                Dim nbtsPurchaseValue As New NonBreakingTextSection(_report.PageType)

                nbtsPurchaseValue.AddParagraph(CaptionHelper.GetScreenControlCaption(48126, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                nbtsPurchaseValue.AddParagraph(CStr(tpb2CI.Data.Rows(0).Field(Of Decimal?)(TaxPFICSale.Fields.PURCHASEVALUE).Value), True, Nothing, "{0:###,0.00}", True, False)

                _report.AddSection(nbtsPurchaseValue)
            End If


            ' The spacer follows every sale that was not skipped, including the last one.
            _report.AddVerticalSpacerSection(1, Nothing, False)

            ' The separator line goes only between rows, so the section does not end with a
            ' trailing line.
            If GeneralHelpers.IsNotLast(dr) = True Then
                _report.AddVerticalLineSection()
            End If

        Next

    End Sub

#End Region

#Region " 12 Insurances "

    ''' <summary>
    ''' Outputs the single life insurance record for the return. If none of its three fields has a
    ''' value, a fallback message is written instead.
    ''' </summary>
    Private Sub TaxReturn_LifeInsurance()

        ' Pull the TaxReturn_QuestionScreen to determine the answer
        Dim trqsCI As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 51, Nothing)
        If trqsCI.Success = False Then Throw New CacheItemException(trqsCI, False, False)
        If trqsCI.IsEmpty Then Exit Sub

        ' The flag is set by each of the three field blocks and read at the end to decide whether
        ' to print the "No answers provided" message.
        Dim isAnswer As Boolean = False

        ' Output the section
        _report.AddTextSection("Life Insurance",
                               Nothing, AlignmentH.Left, , True, False,
                               10,
                               Color.Black,
                               Color.LightGray,
                               False, False, False, 0, Nothing)

        'Get the TaxReturn_LifeInsurance rows
        Dim tli As CacheItem = RENNONOR.DataLayer.TaxReturn_LifeInsurance.Get(_taxReturnID, Nothing)
        If tli.Success = False Then Throw New CacheItemException(tli, False, False)
        ' Exactly one record per return is required, unlike the PFIC list. Because the heading has
        ' already been written, a missing record throws after the heading exists in the report.
        If tli.IsSingleRow = False Then Throw New CacheItemException(tli, True, False)

        If tli.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCEYNANSWERID).HasValue Then

            Dim nbtsIsActive As New NonBreakingTextSection(_report.PageType)

            isAnswer = True

            nbtsIsActive.AddParagraph(CaptionHelper.GetScreenControlCaption(36878, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
            Dim ynCI As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, tli.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCEYNANSWERID), False, Nothing)
            If ynCI.Success = False Then Throw New CacheItemException(ynCI, False, False)
            If ynCI.IsSingleRow = False Then Throw New CacheItemException(ynCI, True, False)

            nbtsIsActive.AddParagraph(ynCI.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

            _report.AddSection(nbtsIsActive)
        End If

        ' The type id is resolved through the LifeInsuranceType lookup so that the report shows
        ' the type's name rather than its number.
        If tli.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCETYPEID).HasValue Then

            Dim nbtsCasinoLoyaltyScheme As New NonBreakingTextSection(_report.PageType)

            isAnswer = True

            nbtsCasinoLoyaltyScheme.AddParagraph(CaptionHelper.GetScreenControlCaption(36877, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
            Dim ctCI As CacheItem = RENNONOR.DataLayer.LifeInsuranceType.Get(tli.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCETYPEID), Nothing)
            If ctCI.Success = False Then Throw New CacheItemException(ctCI, False, False)
            If ctCI.IsSingleRow = False Then Throw New CacheItemException(ctCI, True, False)

            nbtsCasinoLoyaltyScheme.AddParagraph(ctCI.Data.Rows(0).Field(Of String)(LifeInsuranceType.Fields.LIFEINSURANCETYPENAME), True, Nothing, Nothing, False, False)

            _report.AddSection(nbtsCasinoLoyaltyScheme)

        End If

        ' Only Nothing is excluded here, so an empty notes string still outputs a block and counts
        ' as an answer.
        If tli.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCENOTES) IsNot Nothing Then
            Dim nbtsValueAtOriginDate As New NonBreakingTextSection(_report.PageType)

            isAnswer = True

            nbtsValueAtOriginDate.AddParagraph(CaptionHelper.GetScreenControlCaption(36876, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
            nbtsValueAtOriginDate.AddParagraph(tli.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_LifeInsurance.Fields.LIFEINSURANCENOTES), True, Nothing, Nothing, False, False)

            _report.AddSection(nbtsValueAtOriginDate)
        End If

        ' This caption and the next two are output unconditionally, whether or not any answers
        ' exist. They are written before the fallback message.
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(34163, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                               Nothing, AlignmentH.Left, , False, False, 10,
                               Nothing, Nothing, True,
                               False, False, 0, Nothing)

        _report.AddTextSection(CaptionHelper.GetViewCellCaption(34164, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                               Nothing, AlignmentH.Left, , False, False, 10,
                               Nothing, Nothing, True,
                               False, False, 0, Nothing)


        _report.AddTextSection(CaptionHelper.GetViewCellCaption(34323, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                               Nothing, AlignmentH.Left, , False, False, 10,
                               Nothing, Nothing, True,
                               False, False, 0, Nothing)

        ' The fallback message is reached only when all three fields were absent, and it appears
        ' after the three fixed captions.
        If isAnswer = False Then
            _report.AddTextSection("No answers provided")
        End If

        ' The trailing spacer separates this block from whatever section the report adds next.
        _report.AddVerticalSpacerSection(1, Nothing, False)

    End Sub

#End Region
End Class
End Namespace
