' Renders two optional parts of a tax return data-submission report: non-US payments or benefits,
' and alimony received, and is compiled only when the BwAndYw symbol is not defined. Each method
' first asks the question-screen data for the return; an empty result skips that part entirely,
' heading included. Otherwise it writes a gray heading with a bottom border. It then reads the
' stored record, resolves each id to its display name through a lookup table, and appends one
' non-breaking caption/value section per filled field to the shared _report. Every data call must
' succeed, and single-record lookups must return exactly one row, or a CacheItemException is
' thrown and the report is aborted.
#If Not BwAndYw Then

Option Strict On

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Generic = System.Collections.Generic

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#If False Then ' declarations kept once, in Report.designer.vb
#Region "Declarations"

        ''' <summary>
        ''' The report every section below is appended to, in call order.
        ''' </summary>
        Private _report As RalnoRoReport

        ''' <summary>
        ''' Selects the return whose question-screen, benefit and alimony data are read.
        ''' </summary>
        Private ReadOnly _taxReturnID As System.Nullable(Of Integer)
        Private ReadOnly _clientID As System.Nullable(Of Integer)
        ''' <summary>
        ''' This and the other read-only values are passed unchanged to every caption lookup, so
        ''' labels follow the client, return type, year, spouse flag and workflow.
        ''' </summary>
        Private ReadOnly _inclSpouse_IsYes As Boolean
        Private ReadOnly _taxReturnTypeID As System.Nullable(Of Integer)
        Private ReadOnly _workflowTypeID As System.Nullable(Of Integer)
        Private ReadOnly _taxYear As System.Nullable(Of Integer)

#End Region
#End If

#Region "Methods"

        ''' <summary>
        ''' Builds one block per benefit record. List rows supply the ids, each id is fetched as a
        ''' full record, and each non-null field becomes a caption/value pair in fixed order: type,
        ''' country, benefit type, other benefit name, currency, amount. A record with every field
        ''' null still gets the spacer after it.
        ''' </summary>
        Private Sub TaxReturn_NonUSUnemploymentBenefitGrid()
            Dim itm As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 133, Nothing)
            If Not itm.Success Then Throw New Structures.CacheItemException(itm, False, False)

            ' An empty screen result means the question was not answered, so nothing is written,
            ' not even the heading.
            If itm.IsEmpty Then Exit Sub

            Dim benefits As CacheItem = RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.Get(_taxReturnID, Nothing)
            If Not benefits.Success Then Throw New Structures.CacheItemException(benefits, False, False)

            ' The heading is written before the loop, so it appears even when the list has no
            ' rows.
            _report.AddTextSection("Non-US Payment or Benefit Details", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, True, False, 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)

            For Each r As DataRow In benefits.Data.Rows
                ' List rows without an id are skipped with no spacer or divider.
                If r.Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit_SimpleList.Fields.TAXUNEMPLOYMENTBENEFITID) Is Nothing Then Continue For
                Dim benefit As CacheItem = RENNONOR.DataLayer.TaxUnemploymentBenefit.Get(r.Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit_SimpleList.Fields.TAXUNEMPLOYMENTBENEFITID), Nothing)
                If Not benefit.Success Then Throw New Structures.CacheItemException(benefit, False, False)
                ' Requiring exactly one row lets the code below read Rows(0) with no further
                ' checks.
                If Not benefit.IsSingleRow Then Throw New Structures.CacheItemException(benefit, True, False)

                ' One variable is reused, but each field block assigns a new section before adding
                ' text, so sections never share content.
                Dim grid As NonBreakingTextSection = Nothing

                If benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.TSJTYPEID) IsNot Nothing Then
                    ' The caption paragraph is added with False and the value paragraph with True
                    ' in every block.
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(46199, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    ' The stored id is turned into a name through its lookup table; a missing or
                    ' duplicated lookup row throws instead of printing a blank.
                    Dim item As CacheItem = RENNONOR.DataLayer.TSJType.Get(benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.TSJTYPEID), False, Nothing)
                    If Not item.Success Then Throw New Structures.CacheItemException(item, False, False)
                    If Not item.IsSingleRow Then Throw New Structures.CacheItemException(item, True, False)
                    grid.AddParagraph(item.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)
                    _report.AddSection(grid)
                End If

                If benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.COUNTRYID) IsNot Nothing Then
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(46195, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    Dim item As CacheItem = RENNONOR.DataLayer.Country.Get(benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.COUNTRYID), False, False, False, Nothing)
                    If Not item.Success Then Throw New Structures.CacheItemException(item, False, False)
                    If Not item.IsSingleRow Then Throw New Structures.CacheItemException(item, True, False)
                    grid.AddParagraph(item.Data.Rows(0).Field(Of String)(DAL.Silos.Country.Fields.COUNTRYNAME), True)
                    _report.AddSection(grid)
                End If

                If benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.BENEFITTYPEID) IsNot Nothing Then
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(49723, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    Dim item As CacheItem = RENNONOR.DataLayer.BenefitType.Get(benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.BENEFITTYPEID), Nothing)
                    If Not item.Success Then Throw New Structures.CacheItemException(item, False, False)
                    If Not item.IsSingleRow Then Throw New Structures.CacheItemException(item, True, False)
                    grid.AddParagraph(item.Data.Rows(0).Field(Of String)(DAL.Silos.BenefitType.Fields.BENEFITTYPENAME), True)
                    _report.AddSection(grid)
                End If

                ' This free-text field is checked only against Nothing, so an empty string still
                ' produces a section with a blank value.
                If benefit.Data.Rows(0).Field(Of String)(DAL.Silos.TaxUnemploymentBenefit.Fields.OTHERBENEFITTYPENAME) IsNot Nothing Then
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(49724, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    grid.AddParagraph(benefit.Data.Rows(0).Field(Of String)(DAL.Silos.TaxUnemploymentBenefit.Fields.OTHERBENEFITTYPENAME), True)
                    _report.AddSection(grid)
                End If

                If benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.CURRENCYID) IsNot Nothing Then
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(46196, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    Dim item As CacheItem = RENNONOR.DataLayer.Currency.Get(benefit.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxUnemploymentBenefit.Fields.CURRENCYID), False, False, Nothing)
                    If Not item.Success Then Throw New Structures.CacheItemException(item, False, False)
                    If Not item.IsSingleRow Then Throw New Structures.CacheItemException(item, True, False)
                    ' The currency is shown by its code rather than a name.
                    grid.AddParagraph(item.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
                    _report.AddSection(grid)
                End If

                If benefit.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxUnemploymentBenefit.Fields.BENEFITAMT) IsNot Nothing Then
                    grid = New NonBreakingTextSection(_report.PageType) : grid.AddParagraph(CaptionHelper.GetScreenControlCaption(46193, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                    ' The null check above guarantees that .Value exists. The amount is passed as
                    ' text together with the ###,0.00 pattern and extra flags for AddParagraph to
                    ' apply.
                    grid.AddParagraph(CStr(benefit.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxUnemploymentBenefit.Fields.BENEFITAMT).Value), True, Nothing, "{0:###,0.00}", True)
                    _report.AddSection(grid)
                End If
                ' A spacer follows every record that reaches this point, the last one included.
                _report.AddVerticalSpacerSection()
                ' The divider goes only between records, so the final block is not followed by a
                ' line.
                If Helpers.GeneralHelpers.IsNotLast(r) Then _report.AddVerticalLineSection()
            Next
        End Sub

        ''' <summary>
        ''' Renders the single alimony record of the return, using the same question-screen gate;
        ''' only the yes/no answer field is shown.
        ''' </summary>
        Private Sub TaxReturn_AlimonyReceived()
            Dim itm As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 137, Nothing)
            If Not itm.Success Then Throw New Structures.CacheItemException(itm, False, False)

            If itm.IsEmpty Then Exit Sub

            ' The heading is written before the record is fetched, so a failed fetch throws after
            ' the heading is already in the report.
            _report.AddTextSection("Alimony Received", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, True, False, 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)
            Dim result As CacheItem = RENNONOR.DataLayer.TaxReturn_AlimonyReceived.Get(_taxReturnID, Nothing)
            If Not result.Success Then Throw New Structures.CacheItemException(result, False, False)
            ' A non-empty screen requires exactly one alimony row for the return; zero or several
            ' rows throw.
            If Not result.IsSingleRow Then Throw New Structures.CacheItemException(result, True, False)
            ' Starts False and is set True only when the answer section is written, so True means
            ' content was added.
            Dim tblSectionIsEmpty As Boolean
            If (result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_AlimonyReceived.Fields.ALIMONYRECEIVEDYNANSWERID)).HasValue Then
                Dim grid As New NonBreakingTextSection(_report.PageType)
                tblSectionIsEmpty = True
                grid.AddParagraph(CaptionHelper.GetScreenControlCaption(46602, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                ' For this lookup the answer id is the second argument, not the first.
                Dim item As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_AlimonyReceived.Fields.ALIMONYRECEIVEDYNANSWERID), False, Nothing)
                If Not item.Success Then Throw New Structures.CacheItemException(item, False, False)
                If Not item.IsSingleRow Then Throw New Structures.CacheItemException(item, True, False)
                grid.AddParagraph(item.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                _report.AddSection(grid)
            End If

            ' With no stored answer, a placeholder line keeps the heading from standing alone.
            If Not tblSectionIsEmpty Then _report.AddTextSection("No answers provided")
            ' A trailing spacer separates this part from whatever the report adds next.
            _report.AddVerticalSpacerSection()
        End Sub

#End Region

    End Class

End Namespace

#End If
