' Adds the advance child tax credit, health coverage, income and employment parts of a tax
' return's data-submission report. Each method first asks the data layer whether the return has
' the matching question screen or question set, and returns without writing anything if the result
' is empty. Any lookup that fails, or that must return one row and does not, throws
' CacheItemException. All methods read the shared fields _taxReturnID, _clientID,
' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID, and write into the shared
' _report, so these fields must be set before any method runs.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

  Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Data"

#End Region

#Region "Sections"

    ''' <summary>
    ''' Writes a light-gray heading and then the yes/no answer to the advance child tax credit
    ''' question, or "No answers provided" when no answer is stored. The detail lookup must return
    ''' exactly one row, otherwise it throws.
    ''' </summary>
    Private Sub TaxReturn_AdvanceChildTaxCredit()

      Dim result As CacheItem
      Dim row As DataRow

      result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, GlobalTemplate_QuestionScreenType.AdvanceChildTaxCredit)

      If Not result.Success Then Throw New CacheItemException(result)

      ' An empty screen result means the screen does not apply to this return, so not even the
      ' heading is written.
      If result.IsEmpty Then Exit Sub
      _report.AddTextSection("Advance Child Tax Credit", , AlignmentH.Tabled, AbstractBorderType.HorizontalLines, True, , 10, Color.Black, Color.LightGray, , , , 0, , SpacerType.BottomOnly)

      result = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(_taxReturnID)
      If Not result.Success Then Throw New CacheItemException(result)
      If Not result.IsSingleRow Then Throw New CacheItemException(result, True)
      row = result.Data.Rows(0)

      ' hasAnswer stays False unless the answer ID below is non-null, and that is what triggers
      ' the fallback line.
      Dim hasAnswer As Boolean

      If row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.ADVANCECHILDTAXCREDITYNANSWERID) IsNot Nothing Then

        ' The question caption and its answer go into one section, so they are added to the report
        ' together.
        Dim answerSection As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

        With answerSection

          hasAnswer = True

          .AddParagraph(CaptionHelper.GetScreenControlCaption(GlobalTemplate_Column.AdvanceChildTaxCredit_Question, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

          ' The stored value is only an ID, so its display name is looked up in YNAnswer, which
          ' must return exactly one row.
          Dim ynAnswerResult As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.ADVANCECHILDTAXCREDITYNANSWERID))

          If Not ynAnswerResult.Success Then Throw New CacheItemException(ynAnswerResult)
          If Not ynAnswerResult.IsSingleRow Then Throw New CacheItemException(ynAnswerResult, True)

          .AddParagraph(ynAnswerResult.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, , , False)

          _report.AddSection(answerSection, SpacerType.BottomOnly)

        End With

      End If

      ' For example, a row whose answer ID is null produces the heading followed directly by "No
      ' answers provided".
      If Not hasAnswer Then
        _report.AddTextSection("No answers provided", , AlignmentH.Tabled, AbstractBorderType.HorizontalLines, , , , , , , , , 0, , SpacerType.BottomOnly)
      End If

      _report.AddVerticalSpacerSection()

    End Sub

    ''' <summary>
    ''' Writes one block per advance child tax credit record, giving each record's date and amount
    ''' when they are present. The list comes from the simple list, and each record's detail is then
    ''' loaded by its ID.
    ''' </summary>
    Private Sub TaxReturn_AdvanceChildTaxCreditGrid()

      Const Tag As String = "Advance Child Tax Credit Details"

      Dim result As CacheItem
      Dim childTaxCreditList, childTaxCreditDetail As DataTable

      result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, GlobalTemplate_QuestionScreenType.AdvanceChildTaxCreditGrid)
      If Not result.Success Then Throw New CacheItemException(result)
      If result.IsEmpty Then Exit Sub

      result = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.Get(_taxReturnID)
      If Not result.Success Then Throw New CacheItemException(result)
      ' An empty list still produces the heading, with nothing beneath it.
      childTaxCreditList = result.Data

      _report.AddTextSection(Tag, , ,
                             AbstractBorderType.HorizontalLines, True, ,
                             10, Color.Black,
                             Color.LightGray, ,
                             , , 0, ,
                             SpacerType.BottomOnly)

      For Each childDependentRow As DataRow In childTaxCreditList.Rows
        Dim taxAdvanceChildTaxCreditID As Nullable(Of Integer)

        taxAdvanceChildTaxCreditID = childDependentRow.Field(Of Nullable(Of Integer))(DAL.Silos.TaxAdvanceChildTaxCredit_SimpleList.Fields.TAXADVANCECHILDTAXCREDITID)

        ' Rows with a null ID are skipped completely, including their spacer and separator line.
        If taxAdvanceChildTaxCreditID IsNot Nothing Then
          result = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Get(childDependentRow.Field(Of Nullable(Of Integer))(DAL.Silos.TaxAdvanceChildTaxCredit_SimpleList.Fields.TAXADVANCECHILDTAXCREDITID))
          If Not result.Success Then Throw New CacheItemException(result)
          If Not result.IsSingleRow Then Throw New CacheItemException(result, True)
          childTaxCreditDetail = result.Data

          ' Date and amount are each written only when they are non-null, so a record with neither
          ' one adds only the spacer.
          If childTaxCreditDetail.Rows(0).Field(Of Nullable(Of Date))(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITDATE) IsNot Nothing Then

            Dim dateSection As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

            With dateSection

              .AddParagraph(CaptionHelper.GetScreenControlCaption(GlobalTemplate_Column.AdvanceChildTaxCreditList_AdvanceTaxCreditDate, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
              ' With the "{0:dd MMM yyyy}" format, a date such as 5 July 2021 is written as "05
              ' Jul 2021".
              .AddParagraph(childTaxCreditDetail.Rows(0).Field(Of Nullable(Of Date))(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITDATE).Value, True, , "{0:dd MMM yyyy}", , True)

              _report.AddSection(dateSection, SpacerType.BottomOnly)

            End With

          End If

          If childTaxCreditDetail.Rows(0).Field(Of Nullable(Of Decimal))(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITAMT) IsNot Nothing Then

            Dim amountSection As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

            With amountSection

              .AddParagraph(CaptionHelper.GetScreenControlCaption(GlobalTemplate_Column.AdvanceChildTaxCreditList_AdvanceTaxCreditAmount, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
              ' With the "{0:###,0.00}" format, 1500 is written as "1,500.00" and 0.5 as "0.50".
              .AddParagraph(childTaxCreditDetail.Rows(0).Field(Of Nullable(Of Decimal))(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITAMT).Value, True, , "{0:###,0.00}", True)

              _report.AddSection(amountSection, SpacerType.BottomOnly)

            End With

          End If

          _report.AddVerticalSpacerSection()

          ' GeneralHelpers.IsNotLast decides, row by row, whether a vertical line section
          ' separates this record from the next.
          If GeneralHelpers.IsNotLast(childDependentRow) Then _report.AddVerticalLineSection()

        End If

      Next

    End Sub

    ''' <summary>
    ''' Adds a bookmark and a size-13 dark-gray group heading, but only when the return has a health
    ''' coverage question set. This sets it apart from the size-10 light-gray screen headings used
    ''' by the screen methods.
    ''' </summary>
    Private Sub HealthCoverageSection()
      Dim result As CacheItem

      result = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(GlobalTemplate_QuestionSetType.HealthCoverage, _taxReturnID, False, True)
      If Not result.Success Then Throw New CacheItemException(result)
      If result.IsEmpty Then Exit Sub

      _report.AddBookmarkSection("Health Coverage")

      _report.AddTextSection("Health Coverage", , , AbstractBorderType.HorizontalLines, True, , 13, Color.Black, Color.DarkGray, , , , 0, , SpacerType.BottomOnly)

    End Sub

    ''' <summary>
    ''' Follows the same pattern as TaxReturn_AdvanceChildTaxCredit, using the health question and
    ''' answer. It also always adds the any-type-of-coverage caption after the answer.
    ''' </summary>
    Private Sub TaxReturn_Health()

      ' HasAnswers is simply the value given to answered once the answer ID is known to be
      ' non-null.
      Const HasAnswers As Boolean = True

      Dim answered As Boolean
      Dim result As CacheItem, resultB As CacheItem
      Dim row As DataRow

      result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, GlobalTemplate_QuestionScreenType.Healthy)

      If Not result.Success Then Throw New CacheItemException(result)
      If result.IsEmpty Then Exit Sub
      _report.AddTextSection("Affordable Care Act", , AlignmentH.Tabled, AbstractBorderType.HorizontalLines, True, , 10, Color.Black, Color.LightGray, , , , 0, , SpacerType.BottomOnly)

      resultB = RENNONOR.DataLayer.TaxReturn_Health.Get(_taxReturnID)
      If Not resultB.Success Then Throw New CacheItemException(resultB)
      If Not resultB.IsSingleRow Then Throw New CacheItemException(resultB, True)
      ' The health detail must be a single row, just like the advance child tax credit detail.
      row = resultB.Data.Rows(0)

      If row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_Health.Fields.HEALTHYNANSWERID) IsNot Nothing Then

        Dim healthSection As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

        With healthSection

          answered = HasAnswers

          Dim healthyAnswered As CacheItem
          .AddParagraph(CaptionHelper.GetScreenControlCaption(GlobalTemplate_Column.HealthInsurance_Question, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

          healthyAnswered = RENNONOR.DataLayer.YNAnswer.Get(False, row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_Health.Fields.HEALTHYNANSWERID))

          If Not healthyAnswered.Success Then Throw New CacheItemException(healthyAnswered)
          If Not healthyAnswered.IsSingleRow Then Throw New CacheItemException(healthyAnswered, True)

          .AddParagraph(healthyAnswered.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, , , False)

          _report.AddSection(healthSection, SpacerType.BottomOnly)

        End With

      End If

      ' This caption is written whether or not an answer exists, so it comes before any "No
      ' answers provided" line.
      _report.AddTextSection( _
             TELRAREL.Common.Helpers.CaptionHelper.GetViewCellCaption(GlobalTemplate_Column.HealthInsurance_AnyTypeOfCoverage, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , AlignmentH.Tabled, AbstractBorderType.HorizontalLines, False, , 10, , , True, , , 0, , SpacerType.BottomOnly)

      ' answered is False only when HEALTHYNANSWERID is null.
      If Not answered Then
        _report.AddTextSection("No answers provided", , AlignmentH.Tabled, AbstractBorderType.HorizontalLines, , , , , , , , , 0, , SpacerType.BottomOnly)
      End If

      _report.AddVerticalSpacerSection()

    End Sub

    ''' <summary>
    ''' Writes a large centred "Income" heading when the question set query returns rows. The query
    ''' passes no set type and the positional value 2. Unlike the health and employment groups, no
    ''' bookmark is added.
    ''' </summary>
    Private Sub IncomeGroupSection()

      Dim result As CacheItem
      Const Tag As String = "Income"

      result = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(, _taxReturnID, False, True, 2)
      If Not result.Success Then Throw New CacheItemException(result)
      If result.IsEmpty Then Exit Sub

      ' The width argument 1000 and the size 30 make this heading bigger than the size-13 group
      ' headings.
      _report.AddTextSection(Tag, 1000, AlignmentH.Centred, AbstractBorderType.HorizontalLines, True, , 30, , , , True, True, 0, , SpacerType.BottomOnly)

    End Sub

    ''' <summary>
    ''' Uses the same pattern as HealthCoverageSection: it adds a bookmark and a dark-gray
    ''' "Employment" heading only when the employment question set is not empty.
    ''' </summary>
    Private Sub EmploymentSection()

      Const Tag As String = "Employment"

      Dim result As CacheItem

      result = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(GlobalTemplate_QuestionSetType.Employment, _taxReturnID, False, True)
      If Not result.Success Then Throw New CacheItemException(result)
      If result.IsEmpty Then Exit Sub

      _report.AddBookmarkSection(Tag)

      _report.AddTextSection(Tag, , , AbstractBorderType.HorizontalLines, True, , 13, Color.Black, Color.DarkGray, , , , 0, , SpacerType.BottomOnly)

    End Sub

#End Region

  End Class

End Namespace
