' Builds two parts of a tax return report into the shared `_report` object, using the return and
' client fields held by this partial `Report` class. `TaxReturn_StateFilingIdentity` runs only
' when question screen 202 has data for the return. It then loads the return's single state filing
' identity row and writes one caption-and-value section for each populated column, primary person
' first and then spouse. Identity type and issuing state IDs are first turned into display text
' through lookup fetches. `DependentsSection` writes only a bookmark and a heading, and only when
' question set 9 has data. Any failed or wrongly shaped data fetch stops rendering with a
' `CacheItemException`.
Imports System.Linq
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Namespace Reports.DataSubmission.Template
Partial Public Class Report

    Implements IReport


    ''' <summary>
    ''' The block heading and question caption are written before any field is checked, so a failure
    ''' partway through leaves them already in `_report`. When no column is populated, the
    ''' `captionAdded` flag makes the method write a "No answers provided" line instead of field
    ''' sections.
    ''' </summary>
    Private Sub TaxReturn_StateFilingIdentity()
        'Identity Documents 
        Dim taxReturnQuestionScreenData As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 202, Nothing)
        ' A failed fetch throws with both flags False. Success with zero rows is a different case,
        ' handled by `IsEmpty` below.
        If Not taxReturnQuestionScreenData.Success Then
            Throw New CacheItemException(taxReturnQuestionScreenData, False, False)
        End If
        ' With no question screen data the whole block is skipped. No heading, message or closing
        ' spacer is written, and the identity row is never fetched.
        If Not taxReturnQuestionScreenData.IsEmpty Then

            ' This heading uses size 10, black on light gray. The `DependentsSection` heading uses
            ' 13 on dark gray, so the identity block appears as a smaller heading.
            _report.AddTextSection("State Filing Identity Documents", Nothing, AlignmentH.Left, AbstractBorderType.All, True, False,
                                   10, Drawing.Color.Black, Drawing.Color.LightGray, False, False, False,
                                   0, Nothing, SpacerType.VerticalSpacer1)
            ' All values in the rest of the method come from this one row, read as `Rows(0)` each
            ' time.
            Dim data As CacheItem = RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.Get(_taxReturnID, Nothing)
            If Not data.Success Then
                Throw New CacheItemException(data, False, False)
            End If
            ' Every `Rows(0)` access below depends on this check. A missing identity row, or more
            ' than one row, throws with the second flag True instead of silently using the first
            ' row.
            If Not data.IsSingleRow Then
                Throw New CacheItemException(data, True, False)
            End If
            ' Add a section for the questions and answers
            _report.AddTextSection(
                CaptionHelper.GetViewCellCaption(50908, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                Nothing, AlignmentH.Left, AbstractBorderType.All, False, False,
                10, Nothing, Nothing, True, False, False,
                0, Nothing, SpacerType.VerticalSpacer1)

            ' Each populated-field branch sets this flag. It stays False only when all ten columns
            ' are null, and only then is the placeholder message added.
            Dim captionAdded As Boolean = False
            ' `Field(Of Integer?)` gives `Nothing` for a database null, so `HasValue` tests
            ' whether the column was answered. The ID itself is never printed; it is only used as
            ' a lookup key.
            If data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYTYPEID).HasValue Then
                ' Each field gets its own section: the caption paragraph first, the value
                ' paragraph second, and then the section is added with a vertical spacer. Every
                ' branch below repeats this pattern.
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                ' The caption comes from `CaptionHelper` using the return's client, type, year,
                ' spouse flag and workflow. The label therefore follows that configuration, not
                ' fixed text.
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50156, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                ' The stored type ID is resolved to its name. A lookup that fails or does not
                ' return exactly one row throws, just as the main fetch does.
                Dim lookupData As CacheItem = RENNONOR.DataLayer.IdentityType.Get(data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYTYPEID), Nothing)
                If Not lookupData.Success Then
                    Throw New CacheItemException(lookupData, False, False)
                End If
                If Not lookupData.IsSingleRow Then
                    Throw New CacheItemException(lookupData, True, False)
                End If
                ' The value paragraph shows the looked-up type name, not the numeric ID.
                section.AddParagraph(lookupData.Data.Rows(0).Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If

            ' String columns are tested against `Nothing`, not emptiness. An empty string still
            ' produces a section with a blank value.
            If data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYNO) IsNot Nothing Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50155, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                section.AddParagraph(data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYNO), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)
            End If

            ' The issuing state ID is resolved through `USState` and shown as its state code, not
            ' a name.
            If data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUINGUSSTATEID).HasValue Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50154, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                ' Unlike the `IdentityType` lookup, `USState.Get` takes an extra False argument.
                ' Keep it when adding similar state lookups.
                Dim lookupData As CacheItem = RENNONOR.DataLayer.USState.Get(data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUINGUSSTATEID), False, Nothing)
                If Not lookupData.Success Then
                    Throw New CacheItemException(lookupData, False, False)
                End If
                If Not lookupData.IsSingleRow Then
                    Throw New CacheItemException(lookupData, True, False)
                End If
                section.AddParagraph(lookupData.Data.Rows(0).Field(Of String)(USState.Fields.USSTATECODE), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If

            ' The date is turned into text with `CStr` under the current culture. It is then
            ' handed over together with the pattern `{0:dd MMM yyyy}`: two-digit day, abbreviated
            ' month name, four-digit year.
            If data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUEDATE).HasValue Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50161, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                section.AddParagraph(CStr(data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If
            ' The expiry date follows the same conversion and pattern as the issue date above.
            If data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYEXPIRYDATE).HasValue Then

                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50160, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                section.AddParagraph(CStr(data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYEXPIRYDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If
            ' Spouse fields repeat the primary order: type, number, issuing state, issue date,
            ' expiry date. They are not gated on `_inclSpouse_IsYes`, so any populated spouse
            ' column is printed whatever that flag says.
            If data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYTYPEID).HasValue Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50159, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                ' This uses the same `IdentityType` lookup as the primary type, but keyed by the
                ' spouse column.
                Dim lookupData As CacheItem = RENNONOR.DataLayer.IdentityType.Get(data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYTYPEID), Nothing)
                If Not lookupData.Success Then
                    Throw New CacheItemException(lookupData, False, False)
                End If
                If Not lookupData.IsSingleRow Then
                    Throw New CacheItemException(lookupData, True, False)
                End If
                section.AddParagraph(lookupData.Data.Rows(0).Field(Of String)(IdentityType.Fields.IDENTITYTYPENAME), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If


            ' As with the primary number, only `Nothing` suppresses this section.
            If data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYNO) IsNot Nothing Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50158, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                section.AddParagraph(data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYNO), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If

            ' The spouse issuing state is shown as a state code through the same `USState` lookup.
            If data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUINGUSSTATEID).HasValue Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50157, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                Dim lookupData As CacheItem = RENNONOR.DataLayer.USState.Get(data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUINGUSSTATEID), False, Nothing)
                If Not lookupData.Success Then
                    Throw New CacheItemException(lookupData, False, False)
                End If
                If Not lookupData.IsSingleRow Then
                    Throw New CacheItemException(lookupData, True, False)
                End If
                section.AddParagraph(lookupData.Data.Rows(0).Field(Of String)(USState.Fields.USSTATECODE), True, Nothing, Nothing, False, False)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If

            ' The spouse issue date is converted and formatted exactly like the primary dates.
            If data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUEDATE).HasValue Then
                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50163, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                section.AddParagraph(CStr(data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If
            ' This is the last field branch. After it, `captionAdded` decides whether the
            ' placeholder is needed.
            If data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYEXPIRYDATE).HasValue Then

                Dim section = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                captionAdded = True
                section.AddParagraph(CaptionHelper.GetScreenControlCaption(50162, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                section.AddParagraph(CStr(data.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYEXPIRYDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                _report.AddSection(section, SpacerType.VerticalSpacer1)

            End If

            'special case, there were no answers to insert
            If Not captionAdded Then
                'add a message
                _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.All, False, False,
                                       Nothing, Nothing, Nothing, False, False, False,
                                       0, Nothing, SpacerType.VerticalSpacer1)
            End If

            'all sections close off with this
            _report.AddVerticalSpacerSection(1, Nothing, False)
        End If
    End Sub


    ''' <summary>
    ''' Writes only the Dependents bookmark and heading. The question set fetch serves only as a
    ''' presence test: its rows are never read beyond `IsEmpty`.
    ''' </summary>
    Private Sub DependentsSection()
        'Dependents section 
        Dim taxReturnQuestionSetData As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(9, _taxReturnID, False, True, Nothing, Nothing)
        ' A failed fetch throws before anything is written, so no bookmark is left without a
        ' heading.
        If Not taxReturnQuestionSetData.Success Then
            Throw New CacheItemException(taxReturnQuestionSetData, False, False)
        End If
        ' With no question set rows, neither the bookmark nor the heading appears in the report.
        If Not taxReturnQuestionSetData.IsEmpty Then
            'Bookmark section 
            _report.AddBookmarkSection("Dependents")
            ' The bookmark is added first and the heading straight after it, so the two stay
            ' together.
            _report.AddTextSection("Dependents", Nothing, AlignmentH.Left, AbstractBorderType.All, True, False,
                                   13, Drawing.Color.Black, Drawing.Color.DarkGray, False, False, False,
                                   0, Nothing, SpacerType.VerticalSpacer1)

        End If
    End Sub

End Class
End Namespace
