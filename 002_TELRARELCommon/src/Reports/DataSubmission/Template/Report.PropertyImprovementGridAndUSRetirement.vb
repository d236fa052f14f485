' Adds tax-return detail sections to the shared `_report` for rental property improvements, a
' top-level Other Income heading, and US retirement or social security income. Each routine first
' asks the data layer whether the related question screen or set has data for `_taxReturnID`, and
' adds nothing when that result is empty. Every data-layer call follows the same pattern: a failed
' result throws `CacheItemException`, and a lookup that must return one row throws when it does
' not. Labels come from `CaptionHelper` using the shared client, return type, tax year, spouse and
' workflow fields, so all sections read the same state.
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports System.Drawing
Imports TELRAREL.Common.DAL.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.ViewHelpers
Imports TELRAREL.Common.Constants.SecurityConstants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements IReport

#Region "Ctor & Props"

#End Region

    ''' <summary>
    ''' Writes one block per improvement. For each listed ID it loads the full improvement row, then
    ''' adds a caption-and-value section only for fields that hold a value, followed by a conversion
    ''' note, a spacer and, between improvements, a separator line.
    ''' </summary>
    Private Sub TaxReturn_PropertyImprovementGrid()
        Dim screenRX = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(,
                                                                   _taxReturnID,
                                                                   195)
        If Not screenRX.Success Then Throw New CacheItemException(screenRX)
        ' An empty screen result ends the routine before the heading is written, so a return
        ' without this screen shows nothing at all.
        If screenRX.IsEmpty Then Exit Sub
        Dim propertyImprovementListRX = RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.Get(, _taxReturnID)
        If Not propertyImprovementListRX.Success Then Throw New CacheItemException(propertyImprovementListRX)
        ' The heading is added once, before the loop, so it still appears when the improvement
        ' list has no rows.
        _report.AddTextSection("Rental Property Improvement", , , , True, , 10, Color.Black, Color.LightGray)

        For Each Row As DataRow In propertyImprovementListRX.Data.Rows
            Dim TaxPropertyImprovementID = Row.Field(Of Integer?)(TaxPropertyImprovement_SimpleList.Fields.TAXPROPERTYIMPROVEMENTID)
            ' Rows without an ID are skipped rather than looked up, so they add no sections and no
            ' separator.
            If TaxPropertyImprovementID Is Nothing Then
                Continue For
            End If
            Dim improvementRX = RENNONOR.DataLayer.TaxPropertyImprovement.Get(Row.Field(Of Integer?)(TaxPropertyImprovement_SimpleList.Fields.TAXPROPERTYIMPROVEMENTID))
            If Not improvementRX.Success Then Throw New CacheItemException(improvementRX)
            ' The code reads `Rows(0)` from here on, so any result other than exactly one row
            ' throws instead.
            If Not improvementRX.IsSingleRow Then Throw New CacheItemException(improvementRX, True)

            ' Each field below is guarded by a null check, so a missing value adds neither its
            ' caption nor its value. Each caption and value pair is built into one section and
            ' added as a unit.
            If improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.PROPERTYSHORTADDRESS) IsNot Nothing Then
                Dim propertyShortAddressSection As New NonBreakingTextSection(_report.PageType)
                propertyShortAddressSection.AddParagraph(CaptionHelper.GetScreenControlCaption(50123, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                propertyShortAddressSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.PROPERTYSHORTADDRESS), True)
                _report.AddSection(propertyShortAddressSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of Integer?)(TaxPropertyImprovement.Fields.IMPROVEMENTTYPEID) IsNot Nothing Then
                Dim improvementTypeSection As New NonBreakingTextSection(_report.PageType)
                improvementTypeSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49891, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                ' The stored type ID is only a key. It is resolved to a display name by a second
                ' lookup, which must also return exactly one row.
                Dim improvementTypeRX = RENNONOR.DataLayer.ImprovementType.Get(improvementRX.Data.Rows(0).Field(Of Integer?)(TaxPropertyImprovement.Fields.IMPROVEMENTTYPEID))
                If Not improvementTypeRX.Success Then Throw New CacheItemException(improvementTypeRX)
                If Not improvementTypeRX.IsSingleRow Then Throw New CacheItemException(improvementTypeRX, True)
                improvementTypeSection.AddParagraph(improvementTypeRX.Data.Rows(0).Field(Of String)(ImprovementType.Fields.IMPROVEMENTTYPENAME), True)
                _report.AddSection(improvementTypeSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT) IsNot Nothing Then
                Dim otherImprovementSection As New NonBreakingTextSection(_report.PageType)
                otherImprovementSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49894, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                otherImprovementSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.OTHERIMPROVEMENTTEXT), True)
                _report.AddSection(otherImprovementSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of Date?)(TaxPropertyImprovement.Fields.IMPROVEMENTDATE) IsNot Nothing Then
                Dim improvementDateSection As New NonBreakingTextSection(_report.PageType)
                improvementDateSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49889, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                ' The date is formatted with "dd MMM yyyy". Under an English culture, 5 March 2021
                ' becomes "05 Mar 2021", and the month abbreviation follows the current culture.
                improvementDateSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of Date?)(TaxPropertyImprovement.Fields.IMPROVEMENTDATE), True, , "{0:dd MMM yyyy}", , True)
                _report.AddSection(improvementDateSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of Decimal?)(TaxPropertyImprovement.Fields.IMPROVEMENTAMT) IsNot Nothing Then
                Dim improvementAmtSection As New NonBreakingTextSection(_report.PageType)
                improvementAmtSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49888, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                ' "###,0.00" groups thousands and always keeps one integer digit and two decimals:
                ' 1234.5 prints as "1,234.50" and 0.5 as "0.50".
                improvementAmtSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of Decimal?)(TaxPropertyImprovement.Fields.IMPROVEMENTAMT), True, , "{0:###,0.00}", True)
                _report.AddSection(improvementAmtSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT) IsNot Nothing Then
                Dim improvementExchangeDateSection As New NonBreakingTextSection(_report.PageType)
                ' Both the caption and the value of the converted fields are drawn in blue,
                ' matching the conversion note added after them.
                improvementExchangeDateSection.AddParagraph(CaptionHelper.GetScreenControlCaption(53358, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), foreColor:=Color.Blue)
                improvementExchangeDateSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of String)(TaxPropertyImprovement.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT), True, foreColor:=Color.Blue)
                _report.AddSection(improvementExchangeDateSection)
            End If

            If improvementRX.Data.Rows(0).Field(Of Decimal?)(TaxPropertyImprovement.Fields.USDIMPROVEMENTAMT) IsNot Nothing Then
                ' This variable name is reused from the block above. Each declaration is scoped to
                ' its own `If` block, so the two do not clash.
                Dim improvementExchangeDateSection As New NonBreakingTextSection(_report.PageType)
                improvementExchangeDateSection.AddParagraph(CaptionHelper.GetScreenControlCaption(53359, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), foreColor:=Color.Blue)
                improvementExchangeDateSection.AddParagraph(improvementRX.Data.Rows(0).Field(Of Decimal?)(TaxPropertyImprovement.Fields.USDIMPROVEMENTAMT), True, Color.Blue, "{0:###,0.00}", True)
                _report.AddSection(improvementExchangeDateSection)
            End If

            ' The note is added for every improvement, even when neither US dollar field has a
            ' value.
            _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", foreColor:=Color.Blue)
            _report.AddVerticalSpacerSection()

            ' The separator is added only when `IsNotLast` reports that this row is not the last,
            ' so the final improvement ends on the spacer alone.
            If GeneralHelpers.IsNotLast(Row) Then _report.AddVerticalLineSection()
        Next

    End Sub

    ''' <summary>
    ''' Reads a question set rather than a question screen. When it has data, the routine adds a
    ''' bookmark and a larger heading (size 13 on dark gray, against 10 on light gray elsewhere),
    ''' with no body text of its own.
    ''' </summary>
    Private Sub OtherIncomeSection()
        Dim screenRX = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(64, _taxReturnID)
        If Not screenRX.Success Then Throw New CacheItemException(screenRX)
        If screenRX.IsEmpty Then Exit Sub
        _report.AddBookmarkSection("Other Income")
        _report.AddTextSection("Other Income", , , , True, , 13, Color.Black, Color.DarkGray)
    End Sub


    ''' <summary>
    ''' Writes the US retirement block only when its question screen has data. It shows the yes/no
    ''' answer if one is stored, then a captioned line, and falls back to a placeholder when no
    ''' answer was written.
    ''' </summary>
    Private Sub TaxReturn_USRetirement()
        Dim RX = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(,
                                                             _taxReturnID,
                                                             80)
        If Not RX.Success Then Throw New CacheItemException(RX)
        If Not RX.IsEmpty Then

            _report.AddTextSection("US Retirement or Social Security Income", , , , True, , 10, Color.Black, Color.LightGray)

            ' Defaults to `False` and is set only when the answer section is added, which decides
            ' whether the placeholder text appears below.
            Dim sectionWrittenCounter As Boolean
            Dim dtRxUsRetirement = RENNONOR.DataLayer.TaxReturn_USRetirement.Get(_taxReturnID)
            If Not dtRxUsRetirement.Success Then Throw New CacheItemException(dtRxUsRetirement)
            ' The retirement record is read through `Rows(0)`, so anything other than exactly one
            ' row throws.
            If Not dtRxUsRetirement.IsSingleRow Then Throw New CacheItemException(dtRxUsRetirement, True)

            If dtRxUsRetirement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USRetirement.Fields.USRETIREMENTYNANSWERID).HasValue Then
                Dim retirementStatusSection As New NonBreakingTextSection(_report.PageType)
                sectionWrittenCounter = True
                retirementStatusSection.AddParagraph(CaptionHelper.GetScreenControlCaption(36784, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                ' The stored answer ID is turned into its display name by a further lookup, which
                ' must return exactly one row.
                Dim YNAnswerRX = RENNONOR.DataLayer.YNAnswer.Get(False, dtRxUsRetirement.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USRetirement.Fields.USRETIREMENTYNANSWERID))
                If Not YNAnswerRX.Success Then Throw New CacheItemException(YNAnswerRX)
                If Not YNAnswerRX.IsSingleRow Then Throw New CacheItemException(YNAnswerRX, True)
                retirementStatusSection.AddParagraph(YNAnswerRX.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                _report.AddSection(retirementStatusSection)
            End If

            ' This bold caption is added whether or not an answer was written, so the "No answers
            ' provided" text, when used, appears after it.
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(33842, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, bold:=True)

            If Not sectionWrittenCounter Then
                _report.AddTextSection("No answers provided")
            End If

            ' Closes the block with a spacer. It runs only inside the non-empty branch, so an
            ' empty screen adds no spacing.
            _report.AddVerticalSpacerSection()
        End If
    End Sub

End Class
End Namespace
