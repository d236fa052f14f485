' Builds parts of a tax-return report by appending sections to the shared _report object, each
' part gated on whether question data exists for _taxReturnID. The charity routine loads a list of
' contributions for the return. It then fetches each contribution on its own and adds one
' caption-and-value block for each field that holds a value, with spacing and rules between
' contributions. The two foreign-income routines add only headings, plus a bookmark in the second,
' when their question set returns rows. All three read class-level fields such as _taxReturnID and
' _report, and any failed fetch throws CacheItemException, possibly after some sections have
' already been added.
Imports TELRAREL.Common.AReportRules
Imports System.Drawing
Imports TELRAREL.Common.Constants
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Structures
Imports RalnoRo.Common
Imports RalnoRo.Reporting
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Enums
Imports System.Data

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport


#Region "Section Modules"

        ''' <summary>
        ''' Does nothing unless the question-screen lookup for this return yields data. The grey
        ''' heading is added once, before the loop, so it appears even when the contribution list
        ''' has no rows.
        ''' </summary>
        Private Sub TaxReturn_USCharityContributionGrid()
            Dim ci_q As CacheItem
            ci_q = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 141)
            If Not ci_q.Success Then Throw New CacheItemException(ci_q)
            If Not ci_q.IsEmpty Then
                Dim ci As CacheItem
                ci = RENNONOR.DataLayer.TaxCharityContribution_SimpleList.Get(_taxReturnID)
                If Not ci.Success Then Throw New CacheItemException(ci)
                _report.AddTextSection("US Non-Cash Charitable Contributions", , , , True, , 10, Color.Black, Color.LightGray)

                For Each dr As DataRow In ci.Data.Rows
                    ' A row whose contribution ID is Nothing is skipped entirely, including its
                    ' spacer and rule.
                    If dr.Field(Of Integer?)(TaxCharityContribution_SimpleList.Fields.TAXCHARITYCONTRIBUTIONID) IsNot Nothing Then
                        Dim ci_m As CacheItem
                        ci_m = RENNONOR.DataLayer.TaxCharityContribution.Get(dr.Field(Of Integer?)(TaxCharityContribution_SimpleList.Fields.TAXCHARITYCONTRIBUTIONID))
                        If Not ci_m.Success Then Throw New CacheItemException(ci_m)
                        ' The detail fetch must return exactly one row: zero or several rows
                        ' throw. This means Rows(0) in the blocks below always refers to that
                        ' single contribution.
                        If Not ci_m.IsSingleRow Then Throw New CacheItemException(ci_m, True)

                        ' Each field block is independent, and a Nothing field skips both its
                        ' caption and its value. A contribution holding only a name therefore
                        ' produces a single block. Captions are looked up with the current client,
                        ' return type, tax year, spouse flag and workflow type.
                        If ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.CHARITYNAME) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46930, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.CHARITYNAME), True)
                                _report.AddSection(section)
                            End With
                        End If

                        If ci_m.Data.Rows(0).Field(Of Date?)(TaxCharityContribution.Fields.DONATIONDATE) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46935, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                ' The date is rendered with "{0:dd MMM yyyy}", so a donation on
                                ' day 5 of March prints as "05 Mar" followed by the four-digit
                                ' year. The month abbreviation follows the current culture.
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of Date?)(TaxCharityContribution.Fields.DONATIONDATE).Value, True, , "{0:dd MMM yyyy}", False, True)
                                _report.AddSection(section)
                            End With
                        End If

                        If ci_m.Data.Rows(0).Field(Of Date?)(TaxCharityContribution.Fields.PROPERTYACQUIREDDATE) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46937, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                ' Same date format as the donation date, applied to the
                                ' acquisition date.
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of Date?)(TaxCharityContribution.Fields.PROPERTYACQUIREDDATE).Value, True, , "{0:dd MMM yyyy}", False, True)
                                _report.AddSection(section)
                            End With
                        End If

                        If ci_m.Data.Rows(0).Field(Of Decimal?)(TaxCharityContribution.Fields.COSTAMT) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46934, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                ' The "{0:###,0.00}" format always shows two decimals and groups
                                ' thousands. For example, 1234.5 prints as "1,234.50", and 0
                                ' prints as "0.00" because of the 0 before the decimal point.
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of Decimal?)(TaxCharityContribution.Fields.COSTAMT).Value, True, , "{0:###,0.00}", True)
                                _report.AddSection(section)
                            End With
                        End If


                        If ci_m.Data.Rows(0).Field(Of Decimal?)(TaxCharityContribution.Fields.FAIRMARKETVALUE) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(49736, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                ' Fair market value uses the same number format and argument
                                ' pattern as the cost amount.
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of Decimal?)(TaxCharityContribution.Fields.FAIRMARKETVALUE).Value, True, , "{0:###,0.00}", True)
                                _report.AddSection(section)
                            End With
                        End If

                        If ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.CHARITYFULLADDRESS) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46956, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                ' The address string is printed as stored, with no formatting
                                ' argument.
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.CHARITYFULLADDRESS), True)
                                _report.AddSection(section)
                            End With
                        End If

                        If ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.NOTES) IsNot Nothing Then
                            Dim section As New NonBreakingTextSection(_report.PageType)
                            With section
                                .AddParagraph(CaptionHelper.GetScreenControlCaption(46936, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
                                .AddParagraph(ci_m.Data.Rows(0).Field(Of String)(TaxCharityContribution.Fields.NOTES), True)
                                _report.AddSection(section)
                            End With
                        End If
                        ' A one-unit spacer follows every contribution that had a non-Nothing ID,
                        ' including the final one.
                        _report.AddVerticalSpacerSection(1)
                        ' The horizontal rule is added only when GeneralHelpers.IsNotLast returns
                        ' True for the current list row.
                        If GeneralHelpers.IsNotLast(dr) Then _report.AddVerticalLineSection()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds a single centred group heading when the question set fetched with a final argument
        ''' of 4 has any rows. No content beneath it is added here.
        ''' </summary>
        Private Sub ForeignEarnedIncomeHousingExclusionGroupSection()
            Dim ci As CacheItem
            ci = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 4)
            If Not ci.Success Then Throw New CacheItemException(ci)
            If Not ci.IsEmpty Then
                ' The heading text is a literal, not a caption lookup, so it does not vary by
                ' client, year or workflow.
                _report.AddTextSection("Foreign Earned Income & Housing Exclusion", 1000, AlignmentH.Center, , True, , 30, , , , True, True)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the group routine, this fetch passes 68 as the first argument and omits the
        ''' trailing argument.
        ''' </summary>
        Private Sub FEIEHousingSection()
            Dim ci As CacheItem
            ci = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(68, _taxReturnID, False, True)
            If Not ci.Success Then Throw New CacheItemException(ci)
            If Not ci.IsEmpty Then
                ' The bookmark is added before the heading, so in section order it sits
                ' immediately ahead of the heading text.
                _report.AddBookmarkSection("FEIE & Housing")
                _report.AddTextSection("FEIE & Housing", , , , True, , 13, Color.Black, Color.DarkGray)

            End If
        End Sub

#End Region

    End Class
End Namespace
