' Builds the nationality part of a tax return's data-submission report. It writes a header, then
' one caption-and-answer section for each filled-in field of the return's nationality record, a
' placeholder if no field was written, and a closing spacer. The single method relies on state
' held elsewhere in the partial Report class. _taxReturnID selects the data. The client, return
' type, tax year, spouse and workflow fields feed every caption lookup. _report receives each
' section in the order it is added. Stored IDs become display text through lookup tables, while
' dates and free text are printed straight from the row. A failed data call, or a lookup that does
' not return exactly one row, throws a CacheItemException and stops the section part-way through.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Controls
Imports RalnoRo.Reporting.Structures
Imports TELRAREL.Common.UtilitiesFramework
Imports TELRAREL.Common.UtilitiesFramework.DataInteraction
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Enumerations
Imports TELRAREL.Common.Reports.Helpers
Imports TELRAREL.Common.Structures
Imports telraRelKeys = TELRAREL.Common.KeyNames
Imports TELRAREL.Common.KeyNames.SessionKeys
Imports TELRAREL.Common.DAL.Silos
Imports Silos = TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Reports.Constants
Imports TELRAREL.Common.Reports.Settings
Imports System.Drawing
Imports TELRAREL.Common.Authentication
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DTOs
Imports TELRAREL.Common.Processors
Imports TELRAREL.Common.Reports.Views
Imports TELRAREL.Common.DTOs.Screens
Imports TELRAREL.Common.Repositories

Namespace Reports.DataSubmission.Template
    Partial Public Class Report : Implements IReport


        ''' <summary>
        ''' Writes nothing at all when the first query for this return comes back empty. Otherwise
        ''' the header and the closing spacer are always written, with the field sections between
        ''' them in the fixed order of the blocks below. Moving a block therefore moves that
        ''' answer's place on the page.
        ''' </summary>
        Private Sub TaxReturn_Nationality()

            ' Local variables.
            Dim dt_TaxReturn_Nationality As CacheItem
            ' Holds the one nationality row. Every field block reads from it, so it must be set
            ' before the first block runs.
            Dim dr_TaxReturn_Nationality As DataRow
            ' Reused for every lookup. Each block overwrites it before reading it, so no lookup
            ' result carries over from one field to the next.
            Dim dt_Answer As CacheItem
            ' A new section object is created inside each block and handed to _report, so this
            ' variable never holds a section that gets filled twice.
            Dim textSection As RalnoRo.Reporting.Sections.NonBreakingTextSection
            ' Stays False until some field block writes a section. At the end it decides whether
            ' the "No answers provided" text is added.
            Dim _sectionAdded As Boolean
            ' Reused nullable holder for each ID field. Only HasValue is tested on it; the lookup
            ' call reads the same field from the row again.
            Dim IntegerValue As Integer?

            ' Defaults.
            _sectionAdded = False

            ' Get data if available.
            dt_TaxReturn_Nationality = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 2, Nothing)

            ' The question-screen query only acts as a gate. A failed call throws, an empty result
            ' skips the whole section, and afterwards its result is replaced by the nationality
            ' query. The arguments Nothing, _taxReturnID, 2 and Nothing are passed as they stand.
            If Not dt_TaxReturn_Nationality.Success Then
                Throw New CacheItemException(dt_TaxReturn_Nationality, False, False)
            End If

            ' Report.
            If Not dt_TaxReturn_Nationality.IsEmpty Then

                ' Section header.
                _report.AddTextSection("Nationality", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Pens.Black.Color, Pens.LightGray.Color, False, False, False, 0, Nothing, SpacerType.No)

                ' Get nationality data.
                dt_TaxReturn_Nationality = DataLayer.TaxReturn_Nationality.Get(_taxReturnID, Nothing)

                ' The same variable now holds the nationality data. If this call fails, it throws
                ' before any field is read, but the header has already been added to _report.
                If Not dt_TaxReturn_Nationality.Success Then
                    Throw New CacheItemException(dt_TaxReturn_Nationality, False, False)
                End If

                ' Exactly one nationality row per return is required. Zero rows or several rows
                ' both throw, with True as the second argument instead of the False used for
                ' failed calls, so a catcher can tell the two cases apart.
                If Not dt_TaxReturn_Nationality.IsSingleRow Then
                    Throw New CacheItemException(dt_TaxReturn_Nationality, True, False)
                End If

                ' Row 0 is the only row, as the check above guarantees.
                dr_TaxReturn_Nationality = dt_TaxReturn_Nationality.Data.Rows(0)

                ' NationalityType.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYTYPEID)

                ' A null ID means the question has no stored answer. The block is then skipped
                ' entirely: neither caption nor answer appears, and _sectionAdded keeps its
                ' earlier value.
                If IntegerValue.HasValue Then

                    ' Every field block builds its section with these same arguments. Changing the
                    ' layout of one field means changing the call in that block alone.
                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    ' Inside the With, calls beginning with a dot go to textSection, while calls
                    ' on _report go to the report itself.
                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36317, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.NationalityType.Get(dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYTYPEID), Nothing)

                        ' A lookup failure throws instead of printing a blank answer, so a stored
                        ' ID with no matching NationalityType row stops the report.
                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        ' Same rule as for the nationality row: anything other than one lookup row
                        ' throws with True as the second argument.
                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        ' The answer paragraph passes True as its second argument where the
                        ' caption passed False; this is the only difference between the two calls.
                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.NationalityType.Fields.NATIONALITYTYPENAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' CitizenshipCountry1.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY1ID)

                ' The three citizenship-country fields are independent. For example, if country 1
                ' is null and country 2 is set, only country 2 is printed, under its own caption.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36314, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.Country.Get(dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY1ID), False, False, False, Nothing)

                        ' The Country lookup takes three False flags after the ID. All three
                        ' country blocks use the same flags, so a given ID yields the same name in
                        ' each slot.
                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        ' COUNTRYNAME from the single looked-up row becomes the printed answer.
                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' CitizenshipCountry2.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY2ID)

                ' The second country uses its own caption ID but the same lookup and checks as the
                ' first.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36315, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.Country.Get(dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY2ID), False, False, False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' CitizenshipCountry3.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY3ID)

                ' The third country follows the same pattern; with all three set, three separate
                ' sections appear in order 1, 2, 3.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36316, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.Country.Get(dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY3ID), False, False, False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' GreenCardYNAnswer.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.GREENCARDYNANSWERID)

                ' Yes/no answers go through YNAnswer, with the stored ID as the second argument
                ' after a leading False. All five yes/no fields in this method use this call
                ' shape.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36305, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.YNAnswer.Get(False, dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.GREENCARDYNANSWERID), False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        ' The printed wording comes from YNANSWERNAME in the lookup table, not
                        ' from this code, so changing the table changes the report text.
                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' LivedUSYNAnswer.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSYNANSWERID)

                ' This answer is printed independently of the two date fields that follow. Each
                ' date appears whenever it is set, even when this answer is null.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(44547, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.YNAnswer.Get(False, dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSYNANSWERID), False, Nothing)

                        ' Same failure rules as every other lookup: a failed call and a wrong row
                        ' count throw with different second arguments.
                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' LivedUSStartDate.
                If dr_TaxReturn_Nationality.Field(Of Date?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSSTARTDATE).HasValue Then

                    ' Dates need no lookup, so a non-null date is written straight from the row.
                    ' It is converted to text with CStr, which follows the current culture, and
                    ' passed with the dd MMM yyyy pattern and a final True that the lookup answers
                    ' do not use.
                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(44546, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        .AddParagraph(CStr(dr_TaxReturn_Nationality.Field(Of Date?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSSTARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' LivedUSEndDate.
                If dr_TaxReturn_Nationality.Field(Of Date?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSENDDATE).HasValue Then

                    ' The end date mirrors the start date. Neither date is checked against the
                    ' other, so an end date earlier than the start date is printed as stored.
                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(44545, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        .AddParagraph(CStr(dr_TaxReturn_Nationality.Field(Of Date?)(Silos.TaxReturn_Nationality.Fields.LIVEDUSENDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' USIncomeYNAnswer.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.USINCOMEYNANSWERID)

                ' Another yes/no field, using the same YNAnswer lookup and checks as the others.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(36333, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.YNAnswer.Get(False, dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.USINCOMEYNANSWERID), False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' VisaType.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.VISATYPEID)

                ' The visa type ID is looked up here. The visa text below is a separate free-text
                ' field, and both can appear one after the other.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(37248, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.VisaType.Get(dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.VISATYPEID), Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        ' VISATYPENAME from the one looked-up row becomes the printed answer.
                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.VisaType.Fields.VISATYPENAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' VisaTypeText.
                If dr_TaxReturn_Nationality.Field(Of String)(Silos.TaxReturn_Nationality.Fields.VISATYPETEXT) IsNot Nothing Then

                    ' This block is tested only against Nothing. DBNull reads as Nothing through
                    ' Field(Of String), but an empty string passes the test and prints a caption
                    ' with an empty answer.
                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(49793, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        .AddParagraph(dr_TaxReturn_Nationality.Field(Of String)(Silos.TaxReturn_Nationality.Fields.VISATYPETEXT), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' ExpatriatedYNAnswer.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.EXPATRIATEDYNANSWERID)

                ' Expatriation uses the same yes/no lookup; a null ID skips it like every other
                ' field.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(44544, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.YNAnswer.Get(False, dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.EXPATRIATEDYNANSWERID), False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' UserDependentYNAnswer.
                IntegerValue = dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.USERDEPENDENTYNANSWERID)

                ' This is the last field block, so it is the last place _sectionAdded can become
                ' True before the check below.
                If IntegerValue.HasValue Then

                    textSection = New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

                    With textSection

                        ' Defaults.
                        _sectionAdded = True

                        ' Add caption.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(46301, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                        ' Answer.
                        dt_Answer = DataLayer.YNAnswer.Get(False, dr_TaxReturn_Nationality.Field(Of Integer?)(Silos.TaxReturn_Nationality.Fields.USERDEPENDENTYNANSWERID), False, Nothing)

                        If Not dt_Answer.Success Then
                            Throw New CacheItemException(dt_Answer, False, False)
                        End If

                        If Not dt_Answer.IsSingleRow Then
                            Throw New CacheItemException(dt_Answer, True, False)
                        End If

                        .AddParagraph(dt_Answer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                        ' Add to report.
                        _report.AddSection(textSection, SpacerType.No)

                    End With

                End If

                ' If every field in the row is null, no block runs, the flag stays False, and the
                ' output is the header followed by this placeholder. A single filled field, such
                ' as the visa text alone, is enough to suppress it.
                If Not _sectionAdded Then
                    ' The placeholder is written once, as a plain text section on _report rather
                    ' than as a NonBreakingTextSection, and the spacer after it is still added.
                    _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.No)
                End If

                ' Section spacer.
                _report.AddVerticalSpacerSection(1, Nothing, False)

            End If

        End Sub

    End Class
End Namespace
