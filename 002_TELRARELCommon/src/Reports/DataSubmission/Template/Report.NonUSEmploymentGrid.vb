' Adds the non-US employer details to the report for the current tax return. The question-screen
' record for page 89 acts only as a gate: when it is empty, nothing is added. Otherwise a header
' goes in first. Each employer in the return's employer list is then reloaded by its ID and
' written out as a run of caption-and-value blocks, one block for each field that holds a value.
' The method reads the Report fields it shares with the class's other parts (_taxReturnID,
' _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID) and appends
' everything to _report in page order.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

#Region " Variables "

#End Region

#Region " Sections "

    ''' <summary>
    ''' Every failed or unexpected lookup throws CacheItemException rather than skipping the
    ''' employer. Sections appended to _report before the throw have already been added by then.
    ''' </summary>
    Private Sub TaxReturn_NonUSEmploymentGrid()

      ' Only Success and IsEmpty are read from this result; its Data is never used.
      Dim currentCacheItem = DataLayer.TaxReturn_QuestionScreen.Get(taxReturnID:=_taxReturnID, pageID:=89)

      ' A failed read throws here instead of being treated as empty, so a data error cannot
      ' silently drop the whole section.
      If Not currentCacheItem.Success Then
        Throw New CacheItemException(currentCacheItem)
      End If

      If Not currentCacheItem.IsEmpty Then

        ' Only the TAXEMPLOYERID column of each row is used; every other field comes from a
        ' separate per-employer lookup.
        Dim taxEmployers = DataLayer.TaxEmployer_SimpleList.Get(taxReturnID:=_taxReturnID)

        If Not taxEmployers.Success Then
          Throw New CacheItemException(taxEmployers)
        End If

        ' The header is added once, before the loop. It still appears when the list has no rows or
        ' when every row has a null ID, leaving a header with no details under it.
        _report.AddTextSection("Non-US Employer Details", Nothing, , , True, False, 10, Color.Black, Color.LightGray)

        For Each rowTaxEmployer As DataRow In taxEmployers.Data.Rows

          ' tmp is a scratch holder that is reassigned before each nullable Integer test below, so
          ' a value never carries over from one test to the next.
          Dim tmp As Integer?

          '' If Tax Employer is not Nothing
          tmp = rowTaxEmployer.Field(Of Integer?)(DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID)
          ' A row with a null ID is skipped entirely, including its spacer and separator line.
          If tmp IsNot Nothing Then

            Dim currentTaxEmployer = DataLayer.TaxEmployer.Get(taxEmployerID:=rowTaxEmployer.Field(Of Integer?)(DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID))
            If Not currentTaxEmployer.Success Then
              Throw New CacheItemException(currentTaxEmployer)
            End If
            ' The Rows(0) reads throughout the rest of the loop body depend on this single-row
            ' check.
            If Not currentTaxEmployer.IsSingleRow Then
              Throw New CacheItemException(currentTaxEmployer, True)
            End If

            ' Every field block below follows one pattern: skip it when the value is null,
            ' otherwise build one NonBreakingTextSection that holds the caption paragraph and then
            ' the value paragraph, so a caption is never shown without its value. The order of
            ' these blocks sets the order on the page.
            If currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.EMPLOYERNAME) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(37352, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
              newTextSection.AddParagraph(currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.EMPLOYERNAME), True)
              _report.AddSection(newTextSection)
            End If

            '' If Type of StayJud is not Nothing
            tmp = currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.TSJTYPEID)
            ' The stored ID is resolved to a display name through a second lookup. An ID with no
            ' matching row fails IsSingleRow and throws.
            If tmp IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(44638, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

              Dim currentTSJType = DataLayer.TSJType.Get(currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.TSJTYPEID))
              If Not currentTSJType.Success Then
                Throw New CacheItemException(currentTSJType)
              End If
              If Not currentTSJType.IsSingleRow Then
                Throw New CacheItemException(currentTSJType, True)
              End If

              newTextSection.AddParagraph(currentTSJType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)

              _report.AddSection(newTextSection)
            End If

            '' If Employer Type is not Nothing
            tmp = currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.EMPLOYERTYPEID)
            ' Like the block above, this shows the looked-up name rather than the raw ID.
            If tmp IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(49833, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

              Dim currentEmployerType = DataLayer.EmployerType.Get(currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.EMPLOYERTYPEID))
              If Not currentEmployerType.Success Then
                Throw New CacheItemException(currentEmployerType)
              End If
              If Not currentEmployerType.IsSingleRow Then
                Throw New CacheItemException(currentEmployerType, True)
              End If

              newTextSection.AddParagraph(currentEmployerType.Data.Rows(0).Field(Of String)(DAL.Silos.EmployerType.Fields.EMPLOYERTYPENAME), True)

              _report.AddSection(newTextSection)
            End If

            '' If Other Type of Employer is not Nothing
            If currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.OTHEREMPLOYERTYPENAME) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(49738, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
              newTextSection.AddParagraph(currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.OTHEREMPLOYERTYPENAME), True)
              _report.AddSection(newTextSection)
            End If

            '' If Currency is not Nothing
            tmp = currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.DEFAULTCURRENCYID)
            ' The currency is shown by its CURRENCYCODE column after the ID lookup.
            If tmp IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(47414, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

              Dim currentCurrency = DataLayer.Currency.Get(currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.DEFAULTCURRENCYID))
              If Not currentCurrency.Success Then
                Throw New CacheItemException(currentCurrency)
              End If
              If Not currentCurrency.IsSingleRow Then
                Throw New CacheItemException(currentCurrency, True)
              End If

              newTextSection.AddParagraph(currentCurrency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)

              _report.AddSection(newTextSection)
            End If

            If currentTaxEmployer.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxEmployer.Fields.EMPLOYMENTSTARTDATE) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(37354, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
              ' CStr turns the date into text using the current culture. The "{0:dd MMM yyyy}"
              ' pattern is passed to AddParagraph as a separate argument.
              newTextSection.AddParagraph(CStr(currentTaxEmployer.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxEmployer.Fields.EMPLOYMENTSTARTDATE).Value), True, , "{0:dd MMM yyyy}", , True)
              _report.AddSection(newTextSection)
            End If

            ' The end date is checked independently of the start date, so either one can appear
            ' without the other.
            If currentTaxEmployer.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxEmployer.Fields.EMPLOYMENTENDDATE) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(37353, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
              newTextSection.AddParagraph(CStr(currentTaxEmployer.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxEmployer.Fields.EMPLOYMENTENDDATE).Value), True, , "{0:dd MMM yyyy}", , True)
              _report.AddSection(newTextSection)
            End If

            If currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.EMPLOYERFULLADDRESS) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(47332, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
              newTextSection.AddParagraph(currentTaxEmployer.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.EMPLOYERFULLADDRESS), True)
              _report.AddSection(newTextSection)
            End If

            ' Both amount blocks are drawn in blue. With the pattern "{0:###,0.00}", a value of
            ' 1234.5 becomes 1,234.50 and 0 becomes 0.00, because the 0 before the point forces at
            ' least one integer digit.
            If currentTaxEmployer.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployer.Fields.USDINCOMEAMT) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(47439, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
              newTextSection.AddParagraph(CStr(currentTaxEmployer.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployer.Fields.USDINCOMEAMT).Value), True, Color.Blue, "{0:###,0.00}", True)
              _report.AddSection(newTextSection)
            End If

            If currentTaxEmployer.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployer.Fields.USDTAXAMT) IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(47440, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)
              newTextSection.AddParagraph(CStr(currentTaxEmployer.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployer.Fields.USDTAXAMT).Value), True, Color.Blue, "{0:###,0.00}", True)
              _report.AddSection(newTextSection)
            End If

            '' If Number of working days is not Nothing
            tmp = currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.WORKINGDAYS)
            ' Working days use "{0:n0}", which groups thousands and drops decimals, so 1200
            ' becomes 1,200.
            If tmp IsNot Nothing Then
              Dim newTextSection As New NonBreakingTextSection(_report.PageType)
              newTextSection.AddParagraph(GetScreenControlCaption(47441, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , Color.Blue)

              newTextSection.AddParagraph(CStr(currentTaxEmployer.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployer.Fields.WORKINGDAYS).Value), True, Color.Blue, "{0:n0}", True)

              _report.AddSection(newTextSection)
            End If

            ' Every employer with a non-null ID gets a one-unit spacer. The separator line is
            ' added only when IsNotLast returns true for the current row.
            _report.AddVerticalSpacerSection(1)
            If IsNotLast(rowTaxEmployer) Then
              _report.AddVerticalLineSection()
            End If

          End If

        Next

      End If

    End Sub

#End Region

  End Class
End Namespace
