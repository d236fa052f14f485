' Builds two parts of a tax-return data-submission report by appending sections to the shared
' _report, so the order of calls fixes their order on the page. The consent part reads the answers
' for one question screen and the single consent record. It writes a heading and captions, then
' adds a label/value block for each filled field, or a "No answers provided" line if none are
' filled. The files part shows the file cache item, which is loaded before this code runs, as a
' grid. Both parts read class fields such as _taxReturnID, _clientID and the tax-year settings, so
' those must be set before either runs.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures.ClientReportCodeBehind
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

#Region " Private Fields "

#End Region

        ''' <summary>
        ''' Adds the IRS Consent 2 section, but only when the question screen has answers for this
        ''' return; otherwise it adds nothing at all, not even the heading.
        ''' </summary>
        Private Sub TaxReturn_IRSConsent2()

            ' A failed lookup throws, while an empty result exits quietly before any section is
            ' added.
            Dim answers As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 149, Nothing)
            If Not answers.Success Then Throw New CacheItemException(answers)
            If answers.IsEmpty Then Exit Sub

            _report.AddTextSection("IRS Consent 2", , , , True, , 10, Color.Black, Color.LightGray)

            Dim irsConsent2 As CacheItem = RENNONOR.DataLayer.TaxReturn_IRSConsent2.Get(_taxReturnID, Nothing)
            If Not irsConsent2.Success Then Throw New CacheItemException(irsConsent2)
            ' The code below reads only Rows(0), so anything other than exactly one row throws.
            If Not irsConsent2.IsSingleRow Then Throw New CacheItemException(irsConsent2, True)

            ' These three caption paragraphs are printed whenever the section is shown, even if
            ' every field below is empty.
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(46747,
                                                            _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(46748,
                                                            _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(46755,
                                                            _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), , , , , , 10, , , True)
            Dim sectionAdded As Boolean = False 'If no section is added, then a "No answers provided" section will be added
            ' Field(Of String) yields Nothing for a database null, so a missing first name adds no
            ' block instead of an empty value.
            If (irsConsent2.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2FIRSTNAME) IsNot Nothing) Then
                Dim section_IRSConsent2FirstName As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                sectionAdded = True
                section_IRSConsent2FirstName.AddParagraph("First Name")
                section_IRSConsent2FirstName.AddParagraph(irsConsent2.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2FIRSTNAME), True)
                _report.AddSection(section_IRSConsent2FirstName, SpacerType.Small)
            End If

            If (irsConsent2.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2LASTNAME) IsNot Nothing) Then
                Dim section_IRSConsent2LastName As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                sectionAdded = True
                section_IRSConsent2LastName.AddParagraph("Last Name")
                section_IRSConsent2LastName.AddParagraph(irsConsent2.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2LASTNAME), True)
                _report.AddSection(section_IRSConsent2LastName, SpacerType.Small)
            End If

            ' This caption is added whether or not the yes/no answer exists, and it does not set
            ' sectionAdded.
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(46756,
                                                            _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), , , , , , 10, , , True)
            If (irsConsent2.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2YNANSWERID)).HasValue Then
                Dim section_IRSConsent2YNAnswerID As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                sectionAdded = True
                section_IRSConsent2YNAnswerID.AddParagraph(CaptionHelper.GetScreenControlCaption(48678, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))

                ' The stored answer is only an ID, so a second lookup turns it into a display
                ' name; that lookup must also return exactly one row or it throws.
                Dim lookupIRSConsent2YNAnswerID As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False,
                                                                                  irsConsent2.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2YNANSWERID),
                                                                                  False, Nothing)
                If Not lookupIRSConsent2YNAnswerID.Success Then Throw New CacheItemException(lookupIRSConsent2YNAnswerID)
                If Not lookupIRSConsent2YNAnswerID.IsSingleRow Then Throw New CacheItemException(lookupIRSConsent2YNAnswerID, True)

                section_IRSConsent2YNAnswerID.AddParagraph(lookupIRSConsent2YNAnswerID.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                _report.AddSection(section_IRSConsent2YNAnswerID, SpacerType.Small)
            End If

            If (irsConsent2.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2DATETIME)).HasValue Then
                Dim section_IRSConsent2DateTime As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                sectionAdded = True
                section_IRSConsent2DateTime.AddParagraph(CaptionHelper.GetScreenControlCaption(48680, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing))
                ' .Value is safe here only because HasValue was checked just above.
                section_IRSConsent2DateTime.AddParagraph(CStr(irsConsent2.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_IRSConsent2.Fields.IRSCONSENT2DATETIME).Value), True, , "{0:dd MMM yyyy}", , True)
                _report.AddSection(section_IRSConsent2DateTime, SpacerType.Small)
            End If

            ' sectionAdded stays False only when all four fields are null, so captions alone never
            ' count as answers.
            If Not sectionAdded Then
                _report.AddTextSection("No answers provided")
            End If

            ' The spacer is added in both cases, which keeps the gap before the next section the
            ' same.
            _report.AddVerticalSpacerSection()

        End Sub

        ''' <summary>
        ''' Adds the Files heading and a grid over _taxReturnFileCacheItem.Data; this method does
        ''' not check whether that data holds any rows.
        ''' </summary>
        Private Sub TaxReturn_FilesSection()

            _report.AddTextSection("Files", , , , True, , 13, Color.Black, Color.DarkGray)

            ' The grid is bound straight to the loaded data table, so each column below must name
            ' a field that the table has.
            Dim section As GridSection = New GridSection(_report.PageType, _taxReturnFileCacheItem.Data, , False, 8)

            section.AddColumn(TaxReturnFile.Fields.FILENAMEANDEXTENSION, , , , "File Name")
            section.AddColumn(TaxReturnFile.Fields.FILESUBTYPENAME, , , , "File Type")
            section.AddColumn(TaxReturnFile.Fields.LASTUPDATEDTEXT, , , , "Last Updated By", , , 150)
            ' vbCrLf splits the header over two lines to fit the narrow 70-wide column; with the
            ' "{0:n0}" pattern, a size of 1234.6 would show as "1,235".
            section.AddColumn(TaxReturnFile.Fields.FILESIZEMB, , , , String.Format("File{0}Size (MB)", vbCrLf), , , 70, , , "{0:n0}")

            _report.AddSection(section)

        End Sub

    End Class

End Namespace
