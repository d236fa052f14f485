' Adds two blocks to the shared _report: household member details and foreign housing expense
' answers. Each method first asks TaxReturn_QuestionScreen for the current return and a fixed
' screen number, and only writes output when that lookup returns rows. For every non-null stored
' value it adds a bordered section with a caption paragraph, from CaptionHelper keyed by the
' client, return type, year, spouse flag and workflow fields, followed by the value paragraph. Any
' data-layer call that fails, or a lookup that must return one row but does not, throws
' CacheItemException and stops the method partway through its output.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Drawing

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport

#Region "Variables"

#End Region

#Region "Private Functional Methods"


#Region "Tax Return"

        ''' <summary>
        '''     _ T A X   R E T U R N    H O U S E H O L D   G R I D
        ''' </summary>
        Private Sub TaxReturn_HouseholdGrid()
            ' ciReturn only decides whether the section appears; none of its columns are read.
            Dim ciReturn As CacheItem, ciData As CacheItem

            ' An empty result skips the whole household block, including its heading; a failed
            ' call throws instead.
            ciReturn = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 16)
            If Not ciReturn.Success Then Throw New CacheItemException(ciReturn)

            If Not ciReturn.IsEmpty Then
                ciData = RENNONOR.DataLayer.TaxHousehold_SimpleList.Get(_taxReturnID)
                If Not ciData.Success Then Throw New CacheItemException(ciData)

                ' The heading is added only after the gate passes, so an empty gate leaves no
                ' trace in the report.
                _report.AddTextSection("Household Member Details", , AlignmentH.Left, AbstractBorderType.THIN, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, , SpacerType.Small)

                ' Each member's blocks are written in a fixed order: type, first name, last name,
                ' relationship, other relationship text, days, start date, end date.
                For Each dataRow As DataRow In ciData.Data.Rows
                    Dim taxHouseholdID As Integer? = dataRow.Field(Of Integer?)(TaxHousehold_SimpleList.Fields.TAXHOUSEHOLDID)
                    ' Rows with a null ID are skipped without output, including the spacer and
                    ' separator line written at the end of the loop.
                    If Not taxHouseholdID.HasValue Then Continue For

                    ' The full record is fetched per member; the (item, True) overload is thrown
                    ' when the result is not exactly one row, so a missing or duplicated record
                    ' stops the report here.
                    Dim ciHousehold As CacheItem = RENNONOR.DataLayer.TaxHousehold.Get(dataRow.Field(Of Integer?)(TaxHousehold_SimpleList.Fields.TAXHOUSEHOLDID))
                    If Not ciHousehold.Success Then Throw New CacheItemException(ciHousehold)
                    If Not ciHousehold.IsSingleRow Then Throw New CacheItemException(ciHousehold, True)

                    ' This field holds an ID that is shown through a second lookup which turns it
                    ' into the TSJType name; if the ID is null, the block is omitted.
                    Dim taxSJType As Integer? = ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TSJTYPEID)
                    If taxSJType.HasValue Then
                        ' Every field uses the same pattern: a new section, its caption paragraph,
                        ' its value paragraph, then AddSection with a small spacer.
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(44619, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        Dim ciTSJType As CacheItem = RENNONOR.DataLayer.TSJType.Get(ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TSJTYPEID))
                        If Not ciTSJType.Success Then Throw New CacheItemException(ciTSJType)
                        ' The ID lookup must match exactly one TSJType row, or it throws before
                        ' the section is added.
                        If Not ciTSJType.IsSingleRow Then Throw New CacheItemException(ciTSJType, True)

                        nontbox.AddParagraph(ciTSJType.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True)

                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    ' Only Nothing is tested, so an empty string still produces a block with a
                    ' blank value.
                    If ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.FIRSTNAME) IsNot Nothing Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(37255, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.FIRSTNAME), True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    If ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.LASTNAME) IsNot Nothing Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(37256, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.LASTNAME), True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    ' The relationship ID and the free-text other relationship are tested
                    ' separately, so a member can show both blocks, one, or neither.
                    Dim relationshipID As Integer? = ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRELATIONSHIPID)
                    If relationshipID.HasValue Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(37110, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        ' As with the type, the ID is resolved to a display name and must match
                        ' exactly one row.
                        Dim ciRelationship As CacheItem = RENNONOR.DataLayer.TaxRelationship.Get(ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.TAXRELATIONSHIPID))
                        If Not ciRelationship.Success Then Throw New CacheItemException(ciRelationship)
                        If Not ciRelationship.IsSingleRow Then Throw New CacheItemException(ciRelationship, True)

                        nontbox.AddParagraph(ciRelationship.Data.Rows(0).Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), True)

                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    If ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.OTHERRELATIONSHIPTEXT) IsNot Nothing Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(37108, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of String)(TaxHousehold.Fields.OTHERRELATIONSHIPTEXT), True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    ' Zero is a value, so a member with 0 days still gets a days block; only null
                    ' omits it.
                    Dim householdDays As Integer? = ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.HOUSEHOLDDAYS)
                    If householdDays.HasValue Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(37106, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' "{0:n0}" gives group separators and no decimals, so 1234 renders as
                        ' "1,234" under a culture that uses commas.
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of Integer?)(TaxHousehold.Fields.HOUSEHOLDDAYS), True, , "{0:n0}", True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    If ciHousehold.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.STARTDATE) IsNot Nothing Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(49735, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        ' The "{0:dd MMM yyyy}" pattern prints a two-digit day, an abbreviated
                        ' month name and a four-digit year.
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.STARTDATE), True, , "{0:dd MMM yyyy}", False, True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    ' End date is independent of start date; either can appear without the other.
                    If ciHousehold.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.ENDDATE) IsNot Nothing Then
                        Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                        nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(49734, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                        nontbox.AddParagraph(ciHousehold.Data.Rows(0).Field(Of Date?)(TaxHousehold.Fields.ENDDATE), True, , "{0:dd MMM yyyy}", False, True)
                        _report.AddSection(nontbox, SpacerType.Small)
                    End If

                    ' A spacer follows every member that had an ID, even when none of its fields
                    ' produced a block.
                    _report.AddVerticalSpacerSection()

                    ' The dividing line is left out after the row that GeneralHelpers.IsNotLast
                    ' rejects, so it separates members rather than closing the list.
                    If GeneralHelpers.IsNotLast(dataRow) Then _report.AddVerticalLineSection()
                Next

            End If
        End Sub

        ''' <summary>
        '''     _ T A X   R E T U R N    F E I E    E X P E N S E
        ''' </summary>
        Private Sub TaxReturn_FEIEExpense()
            Dim ciReturn As CacheItem, ciData As CacheItem

            ' Same gate as the household grid, with a different screen number; an empty result
            ' writes nothing.
            ciReturn = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 142)
            If Not ciReturn.Success Then Throw New CacheItemException(ciReturn)

            If Not ciReturn.IsEmpty Then
                ' Unlike the household grid, the heading is written before the data load, so a
                ' failing or non-single-row load throws after the heading is already in the
                ' report.
                _report.AddTextSection("Foreign Housing Expenses", , AlignmentH.Left, AbstractBorderType.THIN, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, , SpacerType.Small)

                ciData = RENNONOR.DataLayer.TaxReturn_FEIEExpense.Get(_taxReturnID)
                If Not ciData.Success Then Throw New CacheItemException(ciData)

                ' The expense data is treated as one row per return; zero or several rows throw.
                If Not ciData.IsSingleRow Then Throw New CacheItemException(ciData, True)

                ' These two caption lines are written unconditionally once the gate passes, before
                ' any answer is checked.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(44812, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , AlignmentH.Left, AbstractBorderType.THIN, False, False, 10, Nothing, Nothing, True, False, False, 0, , SpacerType.Small)
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(44813, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , AlignmentH.Left, AbstractBorderType.THIN, False, False, 10, Nothing, Nothing, True, False, False, 0, , SpacerType.Small)

                ' atLeastOneAnswer records whether any answer block was written; with the single
                ' field checked here it equals yNAnswerID.HasValue.
                Dim atLeastOneAnswer As Boolean = False
                Dim yNAnswerID As Integer? = ciData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIEExpense.Fields.FEIEEXPENSEYNANSWERID)
                If yNAnswerID.HasValue Then
                    Dim nontbox As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.THIN, False, False, Nothing, Nothing, Nothing, False, False, 0)
                    atLeastOneAnswer = True
                    nontbox.AddParagraph(CaptionHelper.GetScreenControlCaption(46980, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                    ' The stored answer ID is resolved to its display name; the lookup must return
                    ' exactly one row.
                    Dim ciAnswerDefinition As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ciData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIEExpense.Fields.FEIEEXPENSEYNANSWERID), False)
                    If Not ciAnswerDefinition.Success Then Throw New CacheItemException(ciAnswerDefinition)
                    If Not ciAnswerDefinition.IsSingleRow Then Throw New CacheItemException(ciAnswerDefinition, True)

                    nontbox.AddParagraph(ciAnswerDefinition.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(nontbox, SpacerType.Small)
                End If

                ' When the answer is null, a plain "No answers provided" line takes the place of
                ' the answer block, so the section is never left empty under its captions.
                If Not atLeastOneAnswer Then
                    _report.AddTextSection("No answers provided", , AlignmentH.Left, AbstractBorderType.THIN)
                End If

                ' A closing spacer separates this block from whatever section the report adds
                ' next.
                _report.AddVerticalSpacerSection()
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
