' Builds the non-US equity-based compensation part of a tax return report. Question screen 103 is
' used as a gate: if it holds no data for the return, nothing is written. Otherwise a simple list
' of stock option IDs is loaded, and each record is fetched in full. Each populated field becomes
' a caption-and-value block, and employer, compensation type and currency IDs are looked up so
' that names and codes are shown. Every failed lookup throws CacheItemException, and a single-row
' lookup that returns any other row count throws with the extra True flag. The caption context and
' the target `_report` come from fields of the partial class.
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports DL = TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.ValidationStructures
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.DAL.Enums
Imports System.Drawing
Imports TELRAREL.Common.Messages.Forms

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements IReport

#Region "TaxReturn_NonUSEmploymentStockOptionGrid"
    ''' <summary>
    ''' Adds sections to `_report` in a fixed order: one heading, then for each stock option the
    ''' non-empty fields in a set sequence, a blue US$ note, a spacer and, except after the last
    ''' record, a rule line.
    ''' </summary>
    Private Sub TaxReturn_NonUSEmploymentStockOptionGrid()


        ' A failed lookup throws, but an empty result returns quietly before the heading is added,
        ' so the report gets no empty section for this screen.
        Dim tri As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 103)
        If Not tri.Success Then
            Throw New CacheItemException(tri)
        End If
        If tri.IsEmpty Then Exit Sub


        ' Only Success is checked here, not emptiness. If the list has no rows, the heading below
        ' is still written and the loop adds nothing.
        Dim tI As CacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.Get(_taxReturnID)
        If Not tI.Success Then
            Throw New CacheItemException(tI)
        End If



        ' The heading is added once, outside the loop, so it appears a single time above all
        ' records rather than above each one.
        _report.AddTextSection("Non-US Equity-based Compensation Details", , , , True, , 10, Color.Black, Color.LightGray, , , , , , SpacerType.OneLine)
        For Each oResult As DataRow In tI.Data.Rows
            Dim stockOptionID = oResult.Field(Of Integer?)(DL.TaxEmploymentStockOption_NonUSSimpleList.Fields.TaxEmploymentStockOptionID)
            ' A list row with a null ID adds no output at all for that row, not even the US$ note
            ' or the separator.
            If stockOptionID Is Nothing Then Continue For
            ' The IsSingleRow check matters because the With block reads Rows(0) without further
            ' checks. A missing or duplicated record stops the whole report with an exception
            ' rather than rendering partial data.
            Dim taxEmploymentStockOptionCi As CacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(oResult.Field(Of Integer?)(DL.TaxEmploymentStockOption_NonUSSimpleList.Fields.TaxEmploymentStockOptionID))
            If Not taxEmploymentStockOptionCi.Success Then
                Throw New CacheItemException(taxEmploymentStockOptionCi)
            ElseIf Not taxEmploymentStockOptionCi.IsSingleRow Then
                Throw New CacheItemException(taxEmploymentStockOptionCi, True)
            End If

            ' Inside this block every `.Field` call reads this single stock option row.
            With taxEmploymentStockOptionCi.Data.Rows(0)

                ' Each field follows the same pattern. A null field adds nothing. Otherwise a
                ' NonBreakingTextSection gets a caption paragraph from GetScreenControlCaption,
                ' which is looked up by control number in the client, return type, year, spouse
                ' and workflow context, followed by the value paragraph, and is added with a
                ' one-line spacer.
                If .Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.TaxEmployerID) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46048, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    ' The stored employer ID is not printed. It is resolved to the employer name
                    ' by its own lookup, under the same success and single-row rules as the record
                    ' itself.
                    Dim employerCI As CacheItem = RENNONOR.DataLayer.TaxEmployer.Get(.Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.TaxEmployerID))
                    If Not employerCI.Success Then
                        Throw New CacheItemException(employerCI)
                    ElseIf Not employerCI.IsSingleRow Then
                        Throw New CacheItemException(employerCI, True)
                    End If
                    tmp.AddParagraph(employerCI.Data.Rows(0).Field(Of String)(DL.TaxEmployer.Fields.EmployerName), True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' Like the employer, the compensation type ID is shown as its name from a separate
                ' single-row lookup.
                If .Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.CompensationTypeID) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46040, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    Dim compensationTypeCI As CacheItem = RENNONOR.DataLayer.CompensationType.Get(.Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.CompensationTypeID))
                    If Not compensationTypeCI.Success Then
                        Throw New CacheItemException(compensationTypeCI)
                    ElseIf Not compensationTypeCI.IsSingleRow Then
                        Throw New CacheItemException(compensationTypeCI, True)
                    End If
                    tmp.AddParagraph(compensationTypeCI.Data.Rows(0).Field(Of String)(DL.CompensationType.Fields.CompensationTypeName), True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' String fields are tested only for Nothing, so an empty string still produces a
                ' block with a blank value line.
                If .Field(Of String)(DL.TaxEmploymentStockOption.Fields.OtherCompensationTypeName) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46047, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(.Field(Of String)(DL.TaxEmploymentStockOption.Fields.OtherCompensationTypeName), True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.GrantDate) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46045, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    ' Dates are passed as text together with the "dd MMM yyyy" pattern and a flag
                    ' in the sixth argument position. The numeric fields below put their flag in
                    ' the fifth position instead.
                    tmp.AddParagraph(CStr(.Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.GrantDate)), True, , "{0:dd MMM yyyy}", , True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.VestDate) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(49740, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(CStr(.Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.VestDate)), True, , "{0:dd MMM yyyy}", , True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.ExerciseDate) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46043, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(CStr(.Field(Of Date?)(DL.TaxEmploymentStockOption.Fields.ExerciseDate)), True, , "{0:dd MMM yyyy}", , True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' Share counts use "###,0.###": under .NET custom numeric formatting, 1234.5
                ' renders as "1,234.5" and 1000 as "1,000", with at most three decimals.
                If .Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.NoOfShares) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(49739, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(CStr(.Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.NoOfShares)), True, , "{0:###,0.###}", True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.CurrencyID) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46041, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    ' The currency is shown by its code, not its ID. This lookup passes two extra
                    ' False arguments that the other lookups do not.
                    Dim currencyCI As CacheItem = RENNONOR.DataLayer.Currency.Get(.Field(Of Integer?)(DL.TaxEmploymentStockOption.Fields.CurrencyID), False, False)
                    If Not currencyCI.Success Then
                        Throw New CacheItemException(currencyCI)
                    ElseIf Not currencyCI.IsSingleRow Then
                        Throw New CacheItemException(currencyCI, True)
                    End If
                    tmp.AddParagraph(currencyCI.Data.Rows(0).Field(Of String)(DL.Currency.Fields.CurrencyCode), True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' Prices use "###,0.00", which always gives two decimals: 1234.5 renders as
                ' "1,234.50" and 0.5 as "0.50".
                If .Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.GrantPrice) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46046, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(CStr(.Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.GrantPrice)), True, , "{0:###,0.00}", True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.ExercisePrice) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(46044, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                    tmp.AddParagraph(CStr(.Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.ExercisePrice)), True, , "{0:###,0.00}", True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' From here on, both the captions and the values are blue. These four blocks come
                ' in order: grant rate text, US$ grant price, exercise rate text, US$ exercise
                ' price. The blue ties them to the blue US$ note below.
                If .Field(Of String)(DL.TaxEmploymentStockOption.Fields.CompositeGrantExchangeRateDateText) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(53446, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                    tmp.AddParagraph(.Field(Of String)(DL.TaxEmploymentStockOption.Fields.CompositeGrantExchangeRateDateText), True, Color.Blue)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' Each US$ figure is tested independently of its rate text, so one can appear
                ' without the other.
                If .Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.UsdGrantPrice) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(53448, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                    tmp.AddParagraph(CStr(.Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.UsdGrantPrice)), True, Color.Blue, "{0:###,0.00}", True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of String)(DL.TaxEmploymentStockOption.Fields.CompositeExerciseExchangeRateDateText) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(53445, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                    tmp.AddParagraph(.Field(Of String)(DL.TaxEmploymentStockOption.Fields.CompositeExerciseExchangeRateDateText), True, Color.Blue)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                If .Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.UsdExercisePrice) IsNot Nothing Then
                    Dim tmp As New NonBreakingTextSection(_report.PageType)
                    tmp.AddParagraph(GetScreenControlCaption(53447, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                    tmp.AddParagraph(CStr(.Field(Of Decimal?)(DL.TaxEmploymentStockOption.Fields.UsdExercisePrice)), True, Color.Blue, "{0:###,0.00}", True)
                    _report.AddSection(tmp, SpacerType.OneLine)
                End If

                ' The note is added for every rendered record, whether or not any of the blue US$
                ' fields were present.
                _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , AlignmentH.Left, , , , , Color.Blue, , , , , , , SpacerType.OneLine)
                ' The extra spacer separates the note from the rule line or from the next record.
                _report.AddVerticalSpacerSection(1)

                ' IsNotLast decides whether a rule line follows. It is given the list row, not the
                ' fetched record, so that the final record is not followed by a trailing line.
                If IsNotLast(oResult) Then
                    _report.AddVerticalLineSection()
                End If
            End With

        Next



    End Sub

#End Region

End Class
End Namespace
