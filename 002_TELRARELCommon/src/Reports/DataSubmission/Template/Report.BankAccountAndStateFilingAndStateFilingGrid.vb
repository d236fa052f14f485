' Adds the bank account, state filing and state filing grid parts of the data submission report by
' appending sections to _report for the return in _taxReturnID. Each method first asks a question
' screen or question set lookup whether that part has data and stays silent when the lookup is
' empty. When it has data, the method adds a header and loads the stored answers. It then adds one
' NonBreakingTextSection per non-null field, holding a caption paragraph followed by a value
' paragraph. Captions are resolved from the shared _clientID, _taxReturnTypeID, _taxYear,
' _inclSpouse_IsYes and _workflowTypeID fields, and sections appear in _report in the order these
' methods are called.
Imports System.Drawing
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

#Region "Fields"
#End Region

#Region "Eligibility / Profile"
        ''' <summary>
        ''' Adds the bank account block only when question screen 77 has rows for this return,
        ''' printing up to four fields (US bank yes/no answer, routing number, account number,
        ''' account type) and a placeholder when none is set.
        ''' </summary>
        Private Sub TaxReturn_BankAccount()

            ' if the bank account screen isn't blank
            Dim taxReturnQuestionScreens As CacheItem
            ' The first and third arguments are Nothing and 77; this lookup only acts as a gate,
            ' and its rows are never read beyond the IsEmpty test.
            taxReturnQuestionScreens = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing,
                                                                                  _taxReturnID,
                                                                                  77,
                                                                                  Nothing)

            ' A failed lookup throws instead of being treated as empty, so a data error stops the
            ' report rather than silently dropping the block.
            If Not taxReturnQuestionScreens.Success Then Throw New CacheItemException(taxReturnQuestionScreens)
            If Not taxReturnQuestionScreens.IsEmpty Then

                ' add a header section for "Bank Account Details"
                _report.AddTextSection(
                    "Bank Account Details",
                    ,
                    ,
                    ,
                    True,
                    ,
                    10,
                    Color.Black,
                    Color.LightGray)

                ' The bank account record is loaded by return id and must be exactly one row; zero
                ' or several rows throw CacheItemException with its second argument True, so
                ' Rows(0) below is always present.
                Dim taxReturnBankAccounts As CacheItem = RENNONOR.DataLayer.TaxReturn_BankAccount.Get(_taxReturnID, Nothing)
                If Not taxReturnBankAccounts.Success Then Throw New CacheItemException(taxReturnBankAccounts)
                If Not taxReturnBankAccounts.IsSingleRow Then Throw New CacheItemException(taxReturnBankAccounts, True)

                ' create a subsection header
                _report.AddTextSection(
                    CaptionHelper.GetViewCellCaption(33839, _clientID,
                                    _taxReturnTypeID,
                                    _taxYear,
                                    _inclSpouse_IsYes,
                                    _workflowTypeID,
                                    True,
                                    Nothing,
                                    Nothing), , , , , , 10, , , True)

                ' Tracks whether any of the four fields printed. For example, a record with only a
                ' routing number and an account type adds two sections and sets this to True, so
                ' the placeholder is skipped; a record with all four fields null prints only the
                ' placeholder.
                Dim hasItem = False

                ' The stored value is a yes/no answer id, not text, so it is resolved through
                ' YNAnswer below before printing.
                If taxReturnBankAccounts.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKYNANSWERID) IsNot Nothing Then

                    ' Each field gets its own section so its caption and value are added to
                    ' _report together as one unit.
                    Dim tmpRow As New NonBreakingTextSection(_report.PageType)

                    hasItem = True
                    ' Caption 46770 is resolved for this return's client, type, year, spouse and
                    ' workflow context, so the label text can differ between returns.
                    tmpRow.AddParagraph(
                        CaptionHelper.GetScreenControlCaption(46770, _clientID,
                                            _taxReturnTypeID,
                                            _taxYear,
                                            _inclSpouse_IsYes,
                                            _workflowTypeID,
                                            True,
                                            Nothing,
                                            Nothing))

                    ' Resolves the answer id to its display name; the lookup must return exactly
                    ' one row or it throws, the same as the record lookup.
                    Dim ynResponses = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturnBankAccounts.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKYNANSWERID), False, Nothing)
                    If Not ynResponses.Success Then Throw New CacheItemException(ynResponses)
                    If Not ynResponses.IsSingleRow Then Throw New CacheItemException(ynResponses, True)

                    tmpRow.AddParagraph(ynResponses.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(tmpRow)

                End If

                ' Only Nothing is tested here, so an empty routing number string still produces a
                ' caption with an empty value.
                If taxReturnBankAccounts.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKROUTINGNO) IsNot Nothing Then

                    Dim tmpRow As New NonBreakingTextSection(_report.PageType)

                    hasItem = True
                    tmpRow.AddParagraph(
                        CaptionHelper.GetScreenControlCaption(36781, _clientID,
                                            _taxReturnTypeID,
                                            _taxYear,
                                            _inclSpouse_IsYes,
                                            _workflowTypeID,
                                            True,
                                            Nothing,
                                            Nothing))

                    ' The value is passed with the format string "{0:#########}", which
                    ' AddParagraph receives along with the string value; the account number below
                    ' is passed without any format string.
                    tmpRow.AddParagraph(
                        taxReturnBankAccounts.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKROUTINGNO), True, , "{0:#########}")

                    _report.AddSection(tmpRow)

                End If

                ' The account number is printed exactly as stored whenever it is not Nothing.
                If taxReturnBankAccounts.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTNO) IsNot Nothing Then

                    Dim tmpRow As New NonBreakingTextSection(_report.PageType)

                    hasItem = True
                    tmpRow.AddParagraph(
                        CaptionHelper.GetScreenControlCaption(36779, _clientID,
                                            _taxReturnTypeID,
                                            _taxYear,
                                            _inclSpouse_IsYes,
                                            _workflowTypeID,
                                            True,
                                            Nothing,
                                            Nothing))

                    tmpRow.AddParagraph(
                        taxReturnBankAccounts.Data.Rows(0).Field(Of String)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTNO),
                        True)

                    _report.AddSection(tmpRow)

                End If

                ' The account type is stored as an id and printed as the BANKACCOUNTTYPENAME of
                ' the matching BankAccountType row.
                If taxReturnBankAccounts.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTTYPEID) IsNot Nothing Then

                    Dim tmpRow As New NonBreakingTextSection(_report.PageType)

                    hasItem = True
                    tmpRow.AddParagraph(
                        CaptionHelper.GetScreenControlCaption(36780, _clientID,
                                            _taxReturnTypeID,
                                            _taxYear,
                                            _inclSpouse_IsYes,
                                            _workflowTypeID,
                                            True,
                                            Nothing,
                                            Nothing))

                    ' The BankAccountType lookup must yield one row; a missing type id row throws
                    ' instead of printing a blank.
                    Dim bankAccounts = RENNONOR.DataLayer.BankAccountType.Get(taxReturnBankAccounts.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTTYPEID), Nothing)
                    If Not bankAccounts.Success Then Throw New CacheItemException(bankAccounts)
                    If Not bankAccounts.IsSingleRow Then Throw New CacheItemException(bankAccounts, True)

                    tmpRow.AddParagraph(
                        bankAccounts.Data.Rows(0).Field(Of String)(BankAccountType.Fields.BANKACCOUNTTYPENAME),
                        True)

                    _report.AddSection(tmpRow)

                End If

                ' Reached with hasItem False only when all four checked fields are Nothing, so the
                ' block still shows under its header instead of leaving the header and subheader
                ' empty.
                If Not hasItem Then
                    _report.AddTextSection("No answers provided")
                End If

                ' The spacer closes the block in both the answered and the placeholder case.
                _report.AddVerticalSpacerSection()

            End If

        End Sub
#End Region

#Region "State Filing"

        ''' <summary>
        ''' Adds the top-level "State Filings" bookmark and a size 13 heading when question set 54
        ''' has data for this return; it loads no answers itself.
        ''' </summary>
        Private Sub StateFilingsSection()
            Dim filingScreens =
            RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(54,
                                                      _taxReturnID,
                                                      False,
                                                      True,
                                                      Nothing,
                                                      Nothing)

            ' The arguments False and True are passed unchanged to the question set lookup; only
            ' Success and IsEmpty are used from the result.
            If Not filingScreens.Success Then Throw New CacheItemException(filingScreens)
            If Not filingScreens.IsEmpty Then
                ' The bookmark is added just before the heading, so it is placed at the heading
                ' that follows it.
                _report.AddBookmarkSection("State Filings")
                _report.AddTextSection("State Filings", , , , True, , 13, Color.Black, Color.DarkGray)
            End If
        End Sub

        ''' <summary>
        ''' Adds the state filing answer block when question screen 96 has data; same pattern as the
        ''' bank account block but with a single yes/no field.
        ''' </summary>
        Private Sub TaxReturn_StateFiling()
            ' if the state filing screen isn't blank
            Dim taxReturnQuestionScreens As CacheItem
            taxReturnQuestionScreens = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing,
                                                                                  _taxReturnID,
                                                                                  96,
                                                                                  Nothing)

            If Not taxReturnQuestionScreens.Success Then Throw New CacheItemException(taxReturnQuestionScreens)
            ' Unlike StateFilingsSection, this header uses size 10 on light gray, matching the
            ' other detail blocks.
            If Not taxReturnQuestionScreens.IsEmpty Then

                ' add a header section for "State Filings"
                _report.AddTextSection(
                    "State Filings",
                    ,
                    ,
                    ,
                    True,
                    ,
                    10,
                    Color.Black,
                    Color.LightGray)

                Dim taxReturnStateFilings As CacheItem = RENNONOR.DataLayer.TaxReturn_StateFiling.Get(_taxReturnID, Nothing)
                If Not taxReturnStateFilings.Success Then Throw New CacheItemException(taxReturnStateFilings)
                ' The state filing record must be a single row; otherwise the report throws rather
                ' than picking one.
                If Not taxReturnStateFilings.IsSingleRow Then Throw New CacheItemException(taxReturnStateFilings, True)

                ' With only one field, hasItem ends False exactly when STATEFILINGYNANSWERID is
                ' Nothing.
                Dim hasItem = False

                ' The yes/no answer id is resolved through YNAnswer exactly as in the bank account
                ' block, with caption 44447 as its label.
                If taxReturnStateFilings.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_StateFiling.Fields.STATEFILINGYNANSWERID) IsNot Nothing Then

                    Dim tmpRow As New NonBreakingTextSection(_report.PageType)

                    hasItem = True
                    tmpRow.AddParagraph(
                        CaptionHelper.GetScreenControlCaption(44447, _clientID,
                                            _taxReturnTypeID,
                                            _taxYear,
                                            _inclSpouse_IsYes,
                                            _workflowTypeID,
                                            True,
                                            Nothing,
                                            Nothing))

                    ' The lookup must return exactly one row for the stored answer id, or it
                    ' throws.
                    Dim ynResponses = RENNONOR.DataLayer.YNAnswer.Get(False, taxReturnStateFilings.Data.Rows(0).Field(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_StateFiling.Fields.STATEFILINGYNANSWERID), False, Nothing)
                    If Not ynResponses.Success Then Throw New CacheItemException(ynResponses)
                    If Not ynResponses.IsSingleRow Then Throw New CacheItemException(ynResponses, True)

                    tmpRow.AddParagraph(ynResponses.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)

                    _report.AddSection(tmpRow)

                End If

                ' Prints the placeholder under the header so an empty answer still shows the
                ' block.
                If Not hasItem Then
                    _report.AddTextSection("No answers provided")
                End If

                _report.AddVerticalSpacerSection()

            End If

        End Sub

        ''' <summary>
        ''' Adds one entry per state filing row listed for the return, gated on question screen 98
        ''' having data.
        ''' </summary>
        Private Sub TaxReturn_StateFilingGrid()

            ' if the state filing grid screen isn't blank
            Dim taxReturnQuestionScreens As CacheItem
            taxReturnQuestionScreens = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing,
                                                                                  _taxReturnID,
                                                                                  98,
                                                                                  Nothing)

            If Not taxReturnQuestionScreens.Success Then Throw New CacheItemException(taxReturnQuestionScreens)
            If Not taxReturnQuestionScreens.IsEmpty Then

                ' The list lookup is only checked for Success, not IsSingleRow, because the grid
                ' may hold any number of rows; with zero rows only the heading below is added.
                Dim stateFilingGrid = RENNONOR.DataLayer.TaxStateFiling_SimpleList.Get(_taxReturnID, Nothing)
                If Not stateFilingGrid.Success Then Throw New CacheItemException(stateFilingGrid)

                _report.AddTextSection("State Filing Details", , , , True, , 10, Color.Black, Color.LightGray)

                ' Rows whose TAXSTATEFILINGID is Nothing are skipped entirely, adding no spacer
                ' and no separator line.
                For Each row As DataRow In stateFilingGrid.Data.Rows

                    '   States
                    '------------------------
                    If row.Field(Of Integer?)(TaxStateFiling_SimpleList.Fields.TAXSTATEFILINGID).HasValue Then

                        ' The list row gives only the id, so the full TaxStateFiling record is
                        ' loaded separately for each row, one lookup per state.
                        Dim state = RENNONOR.DataLayer.TaxStateFiling.Get(row.Field(Of Integer?)(TaxStateFiling_SimpleList.Fields.TAXSTATEFILINGID), Nothing)
                        If Not state.Success Then Throw New CacheItemException(state)
                        If Not state.IsSingleRow Then Throw New CacheItemException(state, True)

                        ' The TSJ type id is resolved through TSJType and printed under caption
                        ' 44912; when it is Nothing, that line is omitted.
                        If state.Data.Rows(0).Field(Of Integer?)(TaxStateFiling.Fields.TSJTYPEID).HasValue Then

                            Dim row2 As New NonBreakingTextSection(_report.PageType)
                            row2.AddParagraph(
                                CaptionHelper.GetScreenControlCaption(44912, _clientID,
                                                    _taxReturnTypeID,
                                                    _taxYear,
                                                    _inclSpouse_IsYes,
                                                    _workflowTypeID,
                                                    True,
                                                    Nothing,
                                                    Nothing))

                            ' The TSJType lookup must return exactly one row for the stored id, or
                            ' it throws.
                            Dim tsjInfo = RENNONOR.DataLayer.TSJType.Get(state.Data.Rows(0).Field(Of Integer?)(TaxStateFiling.Fields.TSJTYPEID), False, Nothing)
                            If Not tsjInfo.Success Then Throw New CacheItemException(tsjInfo)
                            If Not tsjInfo.IsSingleRow Then Throw New CacheItemException(tsjInfo, True)

                            row2.AddParagraph(
                                tsjInfo.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME),
                                True)

                            _report.AddSection(row2)
                        End If

                        ' The state id is resolved through USState to its USSTATENAME and printed
                        ' under caption 44911.
                        If state.Data.Rows(0).Field(Of Integer?)(TaxStateFiling.Fields.USSTATEID).HasValue Then

                            Dim row2 As New NonBreakingTextSection(_report.PageType)
                            row2.AddParagraph(
                                CaptionHelper.GetScreenControlCaption(44911, _clientID,
                                                    _taxReturnTypeID,
                                                    _taxYear,
                                                    _inclSpouse_IsYes,
                                                    _workflowTypeID,
                                                    True,
                                                    Nothing,
                                                    Nothing))

                            ' The USState lookup is held to the same single-row rule as the other
                            ' lookups.
                            Dim usStateInfo = RENNONOR.DataLayer.USState.Get(state.Data.Rows(0).Field(Of Integer?)(TaxStateFiling.Fields.USSTATEID), False, Nothing)
                            If Not usStateInfo.Success Then Throw New CacheItemException(usStateInfo)
                            If Not usStateInfo.IsSingleRow Then Throw New CacheItemException(usStateInfo, True)

                            row2.AddParagraph(
                                usStateInfo.Data.Rows(0).Field(Of String)(USState.Fields.USSTATENAME),
                                True)

                            _report.AddSection(row2)
                        End If

                        ' Added for every row with an id, even when both the type and the state
                        ' are Nothing, so such a row shows as a blank gap.
                        _report.AddVerticalSpacerSection()

                        ' if this isn't the last row add a line
                        If GeneralHelpers.IsNotLast(row) Then
                            ' Adds a separator line between entries so consecutive states stay
                            ' visually apart; the spacer above is added in either case.
                            _report.AddVerticalLineSection()
                        End If
                    End If

                Next
            End If
        End Sub

#End Region

    End Class

End Namespace
