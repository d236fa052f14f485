' Renders the "Leaving the US" block of a tax return data-submission report as one method of the
' partial Report class. It first checks whether the question-screen lookup returns any rows for
' this return. Only if it does, it adds a heading and reads the single TaxReturn_DateLeftUS row.
' Each of that row's nine nullable columns, five unprefixed and four spouse-prefixed, becomes its
' own caption-and-answer section when it holds a value. Yes/no columns are turned into answer
' names through a second lookup. A local flag records whether anything was written, so a row with
' no answers still produces a placeholder line.
Imports TELRAREL.Common.Helpers

Imports Google.Authenticator

Imports System.Drawing

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport


        ''' <summary>
        ''' Reads its inputs from the class fields (_taxReturnID, _clientID, _taxReturnTypeID,
        ''' _taxYear, _inclSpouse_IsYes, _workflowTypeID) and appends sections to _report in a fixed
        ''' order. It returns nothing and reports any data-layer failure by throwing
        ''' CacheItemException. When it throws, sections already appended, including the heading,
        ''' stay in _report.
        ''' </summary>
        Private Sub TaxReturn_DateLeftUS()

            ' The return ID and the literal 4 select the question-screen rows. Only whether any
            ' row comes back is used below, never the rows' contents.
            Dim ciScreenControls As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 4)

            ' A failed lookup is fatal rather than treated as empty. Both flag arguments are False
            ' here, unlike the row-count checks further down, which pass True as the second
            ' argument.
            If Not ciScreenControls.Success Then
                Throw New Structures.CacheItemException(ciScreenControls, False, False)
            End If

            ' An empty result skips the heading, the answers, the placeholder and the trailing
            ' spacer, so the report shows nothing at all for this topic.
            If Not ciScreenControls.IsEmpty Then

                ' The heading is added before the answer row is fetched. If either check below
                ' throws, the heading is already in _report.
                _report.AddTextSection("Leaving the US", , , , True, False, 10, Color.Black, Color.LightGray)

                ' Fetched by return ID alone; every column read below comes from Rows(0) of this
                ' result.
                Dim ciDateLeftUS As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_DateLeftUS.Get(_taxReturnID)

                If Not ciDateLeftUS.Success Then
                    Throw New Structures.CacheItemException(ciDateLeftUS, False, False)
                End If

                ' Exactly one row is required. Zero rows or several rows both throw, which is what
                ' makes the unguarded Rows(0) reads below valid.
                If Not ciDateLeftUS.IsSingleRow Then
                    Throw New Structures.CacheItemException(ciDateLeftUS, True, False)
                End If

                ' Every populated block below sets this to True. It stays False only when all nine
                ' columns are null, and then the placeholder text is added instead.
                Dim Continue_IsPopulated As Boolean = False

                ' Each block follows the same pattern: test one column, build a fresh
                ' NonBreakingTextSection for _report.PageType, add the caption with False and the
                ' answer with True as the second argument, then add that one section to the
                ' report.
                If ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.LIVEDINUSYNANSWERID).HasValue Then
                    ' A new section object per answer keeps each caption paired with its own value
                    ' and nothing else.
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    ' The caption text comes from the helper, keyed by a numeric screen-control ID
                    ' plus client, return type, year, spouse flag and workflow. Each block passes
                    ' its own ID, so reordering or copying a block means carrying its ID along
                    ' with its column.
                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49746,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' The column stores an ID rather than text, so it is looked up through
                    ' YNAnswer.Get and the matching row's YNANSWERNAME is printed. The Integer?
                    ' passed in is known to hold a value because of the HasValue test above.
                    Dim ciYNAnswer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.LIVEDINUSYNANSWERID), False)

                    ' Same failure rule as the main lookups: a failed answer lookup throws rather
                    ' than printing a blank.
                    If Not ciYNAnswer.Success Then
                        Throw New Structures.CacheItemException(ciYNAnswer, False, False)
                    End If

                    ' An answer ID with no matching row, or with more than one, throws here
                    ' instead of printing an empty or ambiguous answer.
                    If Not ciYNAnswer.IsSingleRow Then
                        Throw New Structures.CacheItemException(ciYNAnswer, True, False)
                    End If

                    ' The answer name is added as the second, True-flagged paragraph under the
                    ' caption.
                    nbtsTYDateLeftUS.AddParagraph(ciYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Date columns print a caption plus a formatted value. Reading .Value below cannot
                ' fail on a missing date, because HasValue has just been tested.
                If ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTUREDATE).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36844,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' The date is passed as a string via CStr, together with parIsDateTime and the
                    ' format string. Applied as a .NET composite format under an English culture,
                    ' "{0:dd MMM yyyy}" turns 5 March 2020 into "05 Mar 2020"; how AddParagraph
                    ' uses these arguments is decided inside that method.
                    nbtsTYDateLeftUS.AddParagraph(CStr(ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTUREDATE).Value),
                                                  True,
                                                  parIsDateTime:=True,
                                                  parFormatString:="{0:dd MMM yyyy}")

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' This text column is tested with IsNot Nothing rather than HasValue. An empty
                ' string therefore counts as populated: it sets the flag and produces a section
                ' whose answer line is blank.
                If ciDateLeftUS.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTURETEXT) IsNot Nothing Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37503,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' The free text is printed exactly as stored, with no formatting arguments.
                    nbtsTYDateLeftUS.AddParagraph(ciDateLeftUS.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USDEPARTURETEXT), True)

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Second yes/no column, same lookup and checks as the first, with its own caption
                ' ID.
                If ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNYNANSWERID).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36845,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' Reuses the name ciYNAnswer inside this block only. Each If block has its own
                    ' scope, so the lookups never share a result.
                    Dim ciYNAnswer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNYNANSWERID), False)

                    If Not ciYNAnswer.Success Then
                        Throw New Structures.CacheItemException(ciYNAnswer, False, False)
                    End If

                    If Not ciYNAnswer.IsSingleRow Then
                        Throw New Structures.CacheItemException(ciYNAnswer, True, False)
                    End If

                    nbtsTYDateLeftUS.AddParagraph(ciYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Second date column, formatted the same way as the departure date.
                If ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNDATE).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37740,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' Same CStr conversion and format string as the other dates, so every date in
                    ' this block renders in one style.
                    nbtsTYDateLeftUS.AddParagraph(CStr(ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.USRETURNDATE).Value),
                                                  True,
                                                  parIsDateTime:=True,
                                                  parFormatString:="{0:dd MMM yyyy}")

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' The spouse-prefixed blocks repeat the earlier patterns with their own columns
                ' and caption IDs. They are not gated on _inclSpouse_IsYes, which is only passed
                ' to the caption helper, so any spouse value stored in the row is printed.
                If ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSELIVEDINUSYNANSWERID).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49747,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    ' Same yes/no resolution as the unprefixed answers; a missing or duplicated
                    ' answer row throws here too.
                    Dim ciYNAnswer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSELIVEDINUSYNANSWERID), False)

                    If Not ciYNAnswer.Success Then
                        Throw New Structures.CacheItemException(ciYNAnswer, False, False)
                    End If

                    If Not ciYNAnswer.IsSingleRow Then
                        Throw New Structures.CacheItemException(ciYNAnswer, True, False)
                    End If

                    nbtsTYDateLeftUS.AddParagraph(ciYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Spouse departure date, using the same null test and date formatting as the
                ' earlier date blocks.
                If ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSDEPARTUREDATE).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44576,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    nbtsTYDateLeftUS.AddParagraph(CStr(ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSDEPARTUREDATE).Value),
                                                  True,
                                                  parIsDateTime:=True,
                                                  parFormatString:="{0:dd MMM yyyy}")

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Spouse return yes/no answer, resolved through the same lookup and checks.
                If ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNYNANSWERID).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44578,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    Dim ciYNAnswer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ciDateLeftUS.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNYNANSWERID), False)

                    If Not ciYNAnswer.Success Then
                        Throw New Structures.CacheItemException(ciYNAnswer, False, False)
                    End If

                    If Not ciYNAnswer.IsSingleRow Then
                        Throw New Structures.CacheItemException(ciYNAnswer, True, False)
                    End If

                    nbtsTYDateLeftUS.AddParagraph(ciYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' Final spouse column. Its section is appended last, so the order of blocks in the
                ' code is the order the answers appear in the report.
                If ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNDATE).HasValue Then
                    Dim nbtsTYDateLeftUS As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                    Continue_IsPopulated = True

                    nbtsTYDateLeftUS.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44577,
                                                                                                _clientID,
                                                                                                _taxReturnTypeID,
                                                                                                _taxYear,
                                                                                                _inclSpouse_IsYes,
                                                                                                _workflowTypeID,
                                                                                                True,
                                                                                                Nothing,
                                                                                                Nothing),
                                                  False)

                    nbtsTYDateLeftUS.AddParagraph(CStr(ciDateLeftUS.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxReturn_DateLeftUS.Fields.SPOUSEUSRETURNDATE).Value),
                                                  True,
                                                  parIsDateTime:=True,
                                                  parFormatString:="{0:dd MMM yyyy}")

                    _report.AddSection(nbtsTYDateLeftUS)

                End If

                ' The flag is still False here only when the single row had all nine columns null.
                ' The heading then stands over this one line instead of over nothing.
                If Not Continue_IsPopulated Then

                    ' Uses the default formatting of AddTextSection, unlike the heading, which
                    ' passes explicit styling.
                    _report.AddTextSection("No answers provided")

                End If

                ' The one-unit spacer follows both the answered and the unanswered case,
                ' separating this block from whatever is added to _report next. It lies inside the
                ' non-empty screen check, so a skipped topic adds no spacer either.
                _report.AddVerticalSpacerSection(1)

            End If

        End Sub


    End Class

End Namespace
