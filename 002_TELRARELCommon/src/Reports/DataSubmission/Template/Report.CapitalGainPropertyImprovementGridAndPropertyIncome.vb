' Builds the capital gain property improvement, rental income and property income parts of the
' report, each appending sections to the shared _report in a fixed order. Each routine first asks
' the data layer whether the return has the relevant question screen or question set, and returns
' without output when that result is empty. Any failed fetch, and any lookup that should yield
' exactly one row but does not, throws CacheItemException and stops the build. Captions come from
' CaptionHelper keyed on the shared client, return type, tax year, spouse and workflow fields.
' Stored ids for improvement type, currency and yes/no answers are resolved to display text
' through separate lookups.
Imports System.Drawing

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

  Partial Public Class Report
    Implements IReport

#Region "Private Declarations"

#End Region

#Region "Capital Gains"

    ''' <summary>
    ''' Emits one block per improvement row: property address, improvement type, other text, date,
    ''' currency, amount, composite text and USD amount. Every block ends with the exchange-rate
    ''' note and a spacer, plus a rule between rows.
    ''' </summary>
    Private Sub TaxReturn_CapitalGainPropertyImprovementGrid()
      Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, APScreenEnum.Capital_Gains_Real_Property_Improvement_Grid)
      If Not ci.Success Then Throw New CacheItemException(ci)
      ' Without the improvement grid screen, nothing is written, not even the heading below.
      If ci.IsEmpty Then Exit Sub
      ' The simple list supplies only ids; each improvement's detail is fetched separately inside
      ' the loop.
      Dim ci_Improvements As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.Get(, _taxReturnID)
      If Not ci_Improvements.Success Then Throw New CacheItemException(ci_Improvements)

      ' The heading is added before the loop, so it still appears when the list has no rows.
      _report.AddTextSection("Real Property Improvement", , , , True, , 10, Color.Black, Color.LightGray)

      For Each improvementDR As DataRow In ci_Improvements.Data.Rows
        Dim improvementID As Integer? = improvementDR.Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList.Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID)
        ' A row with a null id is skipped without any output, including its note and separator.
        If Not improvementID.HasValue Then Continue For

        ' Detail must come back as exactly one row; zero or several rows throw with the second
        ' argument set.
        Dim ci_Improvement As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.Get(improvementDR.Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList.Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID))
        If Not ci_Improvement.Success Then Throw New CacheItemException(ci_Improvement)
        If Not ci_Improvement.IsSingleRow Then Throw New CacheItemException(ci_Improvement, True)

        ' Each optional field follows the same pattern: when the stored value is null the block is
        ' skipped, otherwise a section holds the screen caption and then the value. Missing data
        ' therefore leaves no orphan caption.
        If ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.PROPERTYSHORTADDRESS) IsNot Nothing Then
          Dim ntsProperty As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsProperty.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_5_Property, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          ntsProperty.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.PROPERTYSHORTADDRESS), True)
          _report.AddSection(ntsProperty)
        End If

        ' The stored type id is resolved to its name. A null id skips the lookup, but an id that
        ' matches no single row aborts the report.
        Dim prevImprovmentType As Integer? = ci_Improvement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTTYPEID)
        If prevImprovmentType.HasValue Then
          Dim ntsPrevImprovmentType As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsPrevImprovmentType.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_28_Prev_Improvement_Type, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          Dim ci_PrevImprovmentType As CacheItem = RENNONOR.DataLayer.ImprovementType.Get(ci_Improvement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTTYPEID))
          If Not ci_PrevImprovmentType.Success Then Throw New CacheItemException(ci_PrevImprovmentType)
          If Not ci_PrevImprovmentType.IsSingleRow Then Throw New CacheItemException(ci_PrevImprovmentType, True)
          ntsPrevImprovmentType.AddParagraph(ci_PrevImprovmentType.Data.Rows(0).Field(Of String)(DAL.Silos.ImprovementType.Fields.IMPROVEMENTTYPENAME), True)
          _report.AddSection(ntsPrevImprovmentType)
        End If

        If ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT) IsNot Nothing Then
          Dim ntsOtherImprovement As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsOtherImprovement.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_29_Prev_Improvement_Other, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          ntsOtherImprovement.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT), True)
          _report.AddSection(ntsOtherImprovement)
        End If

        If ci_Improvement.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTDATE).HasValue Then
          Dim ntsImprovmentDate As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsImprovmentDate.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_26_Improvement_Date, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          ' The date is formatted as a two-digit day, an abbreviated month name and a four-digit
          ' year.
          ntsImprovmentDate.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTDATE), True, , "{0:dd MMM yyyy}", , True)
          _report.AddSection(ntsImprovmentDate)
        End If

        ' The currency id is shown as the currency code from the lookup, not as the raw id.
        Dim improvmentCurrencyID As Integer? = ci_Improvement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.CURRENCYID)
        If improvmentCurrencyID.HasValue Then
          Dim ntsImprovmentCurrency As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsImprovmentCurrency.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_27_Improvement_Currency, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          Dim ci_ImprovmentCurrency As CacheItem = RENNONOR.DataLayer.Currency.Get(ci_Improvement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.CURRENCYID))
          If Not ci_ImprovmentCurrency.Success Then Throw New CacheItemException(ci_ImprovmentCurrency)
          If Not ci_ImprovmentCurrency.IsSingleRow Then Throw New CacheItemException(ci_ImprovmentCurrency, True)
          ntsImprovmentCurrency.AddParagraph(ci_ImprovmentCurrency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
          _report.AddSection(ntsImprovmentCurrency)
        End If

        If ci_Improvement.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTAMT).HasValue Then
          Dim ntsImprovementAmount As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsImprovementAmount.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_28_Prev_Improvement_Amt, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
          ' "###,0.00" adds group separators and always two decimals, so 1234.5 prints as
          ' "1,234.50" and 0 as "0.00".
          ntsImprovementAmount.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.IMPROVEMENTAMT), True, formatString:="{0:###,0.00}", bold:=True)
          _report.AddSection(ntsImprovementAmount)
        End If

        ' The composite text and the USD amount below are drawn in blue, the same colour as the
        ' conversion note that follows them.
        If ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT) IsNot Nothing Then
          Dim ntsImprovementCompositeText As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsImprovementCompositeText.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_32_Composite_Adjustment_text, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, foreColor:=Color.Blue)
          ntsImprovementCompositeText.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT), True, foreColor:=Color.Blue)
          _report.AddSection(ntsImprovementCompositeText)
        End If

        If ci_Improvement.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.USDIMPROVEMENTAMT).HasValue Then
          Dim ntsPrevImprovmentUSD As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
          ntsPrevImprovmentUSD.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.Capital_Gain_33_Composite_Adjustment, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, foreColor:=Color.Blue)
          ntsPrevImprovmentUSD.AddParagraph(ci_Improvement.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainPropertyImprovement.Fields.USDIMPROVEMENTAMT), True, formatString:="{0:###,0.00}", foreColor:=Color.Blue, bold:=True)
          _report.AddSection(ntsPrevImprovmentUSD)
        End If

        ' The note is added for every improvement, even when no USD amount or composite text was
        ' shown for it.
        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", foreColor:=Color.Blue)
        _report.AddVerticalSpacerSection(1)

        ' A horizontal rule is added only when GeneralHelpers.IsNotLast reports the row is not the
        ' last, so no rule trails the final improvement.
        If GeneralHelpers.IsNotLast(improvementDR) Then _report.AddVerticalLineSection()
      Next improvementDR

    End Sub

#End Region

#Region "Rental Income"

    ''' <summary>
    ''' Adds only a bookmark and a larger, darker top-level heading when the rental properties
    ''' question set has data. No detail rows are written here.
    ''' </summary>
    Private Sub RentalIncomeSection()

      Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(APQSEnum.RentalProperties, _taxReturnID)
      If Not ci.Success Then Throw New CacheItemException(ci)
      If ci.IsEmpty Then Exit Sub

      ' The bookmark is added before the heading so that it sits at the start of this part.
      _report.AddBookmarkSection("Rental Income")
      _report.AddTextSection("Rental Income", , , , True, , 13, Color.Black, Color.DarkGray)

    End Sub

#End Region

#Region "Property Income"

    ''' <summary>
    ''' Writes the property income yes/no answer under its own heading, followed by the grid
    ''' caption, or a placeholder when no answer exists.
    ''' </summary>
    Private Sub TaxReturn_PropertyIncome()
      Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, APScreenEnum.You_Property_Income_And_Expenses)
      If Not ci.Success Then Throw New CacheItemException(ci)
      If ci.IsEmpty Then Exit Sub

      _report.AddTextSection("Rental Property and Income", , , , True, , 10, Color.Black, Color.LightGray)
      Dim ci_PropertyIcomeExpense As CacheItem = RENNONOR.DataLayer.TaxReturn_PropertyIncome.Get(_taxReturnID)
      If Not ci_PropertyIcomeExpense.Success Then Throw New CacheItemException(ci_PropertyIcomeExpense)
      ' Once the screen exists, the property income record must be exactly one row; a missing or
      ' duplicated record throws rather than printing an empty section.
      If Not ci_PropertyIcomeExpense.IsSingleRow Then Throw New CacheItemException(ci_PropertyIcomeExpense, True)
      Dim PropertyIncomeYNAnswerID As Integer? = ci_PropertyIcomeExpense.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_PropertyIncome.Fields.PROPERTYINCOMEYNANSWERID)
      ' Stays False unless a section below is emitted, and it decides whether the placeholder text
      ' is written.
      Dim hasAtLeastOneAnswer As Boolean = False
      If PropertyIncomeYNAnswerID.HasValue Then

        Dim ntsPropertyIncomeYN As New NonBreakingTextSection(_report.PageType, addSpacer:=False)
        hasAtLeastOneAnswer = True
        ntsPropertyIncomeYN.AddParagraph(CaptionHelper.GetScreenControlCaption(SubjectEnum.You_Property_Income_YN, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

        ' The first argument is left out and the stored answer id is passed second, so the answer
        ' name comes from the YNAnswer lookup.
        Dim ci_PropertyIcomeExpenseYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, ci_PropertyIcomeExpense.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_PropertyIncome.Fields.PROPERTYINCOMEYNANSWERID))
        If Not ci_PropertyIcomeExpenseYNAnswer.Success Then Throw New CacheItemException(ci_PropertyIcomeExpenseYNAnswer)
        If Not ci_PropertyIcomeExpenseYNAnswer.IsSingleRow Then Throw New CacheItemException(ci_PropertyIcomeExpenseYNAnswer, True)
        ntsPropertyIncomeYN.AddParagraph(ci_PropertyIcomeExpenseYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

        _report.AddSection(ntsPropertyIncomeYN)
      End If

      ' The grid caption heading is written whether or not an answer was found, so the placeholder
      ' always appears beneath it.
      _report.AddTextSection(CaptionHelper.GetViewCellCaption(SubjectEnum.You_Property_Income_Grid, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), fontSize:=10, bold:=True)

      ' With a null yes/no answer id, this is the only content after the caption.
      If Not hasAtLeastOneAnswer Then _report.AddTextSection("No answers provided")
      _report.AddVerticalSpacerSection(1)

    End Sub

#End Region

  End Class

End Namespace
