Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.Transformations
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Enums.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Utilities
Imports TELRAREL.Common.Utilities.Formatting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template

Partial Public Class Report
    Implements IReport

#Region "TaxReturn_FBARGrid Sections"
    ''' <summary>
    ''' Builds the FBAR part of the submission report. It throws CacheItemException on any failed
    ''' data fetch and on any lookup that does not return exactly one row. The output has one block
    ''' per account in the simple list that has a non-null TAXFBARID. Within a block, each field
    ''' appears in the fixed order written below, and only when its column is non-null.
    ''' </summary>
    Private Sub TaxReturn_FBARGrid()
      ' The question-screen fetch is scoped to this tax return. A failed fetch throws here rather
      ' than being read as "no data".
      Dim trqData As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 124, Nothing)
      ' A failed fetch throws before anything has been added to _report, so the report then holds
      ' no FBAR output at all. Apart from Success and IsEmpty, trqData is never read. None of its
      ' rows or columns reach the output, and its only role is to decide whether the FBAR part
      ' runs.
      If Not trqData.Success Then Throw New CacheItemException(trqData, False, False)

      ' An empty question-screen result is not an error. It only suppresses the whole FBAR part,
      ' heading included. A failed fetch, by contrast, throws on the line above.
      If Not trqData.IsEmpty Then
        ' The simple list is used only for account IDs and row order. Each account's full record
        ' is fetched separately inside the loop.
        Dim fbarDataSimple As CacheItem = RENNONOR.DataLayer.TaxFBAR_SimpleList.Get(_taxReturnID, Nothing)
        ' This check runs before the heading is added, so a failed simple-list fetch leaves no
        ' heading with nothing under it from a failure. Only Success is tested here. An empty but
        ' successful list is allowed and leads to the heading-only case described below.
        If Not fbarDataSimple.Success Then Throw New CacheItemException(fbarDataSimple, False, False)

        ' The heading is added once, before the loop, whenever the question screen returned data.
        ' If the simple list has no rows, or every row has a null TAXFBARID, the heading still
        ' prints with nothing under it.
        _report.AddTextSection("FBAR Form Details", Nothing, AlignmentH.Left, AbstractBorderType.TB, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Large)

        ' Accounts print in the order the simple list returns its rows. This code applies no
        ' sorting of its own.
        For Each row As DataRow In fbarDataSimple.Data.Rows
          ' A row whose TAXFBARID is null is skipped entirely. It gets no detail sections, no
          ' disclaimer, no spacer and no separator, so the account produces no output at all.
          If row.Field(Of Integer?)(TaxFBAR_SimpleList.Fields.TAXFBARID) IsNot Nothing Then
            ' The ID was already checked as non-null above, so the nullable value passed here
            ' always carries a value.
            Dim fbarData As CacheItem = RENNONOR.DataLayer.TaxFBAR.Get(row.Field(Of Integer?)(TaxFBAR_SimpleList.Fields.TAXFBARID), Nothing)
            ' From here on, a throw happens in the middle of the loop. Sections already added for
            ' earlier accounts, and the heading, stay in _report because this method does nothing
            ' to remove them. The caller receives the exception with the FBAR part only partly
            ' built.
            If Not fbarData.Success Then Throw New CacheItemException(fbarData, False, False)
            ' The detail blocks below read Rows(0) without further checks, and this test is what
            ' makes that sound. No row or more than one row for the ID throws. That call passes
            ' True as the second argument, unlike the Success check above, so the two failures
            ' stay distinguishable.
            If Not fbarData.IsSingleRow Then Throw New CacheItemException(fbarData, True, False)

            ' Each field block follows one pattern. It prints only when its column is non-null, so
            ' DBNull suppresses both the caption and the value. An empty string is not null, so it
            ' still prints the caption with a blank value.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.BANKNAME) IsNot Nothing Then
              ' Each field gets its own section holding one caption paragraph and one value
              ' paragraph. Each section is followed by a large spacer.
              Dim banknametext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              ' The caption is fetched by control ID together with the client, return type, tax
              ' year, spouse flag and workflow of this return. The label text comes from that
              ' lookup, not from this code. Every block passes the same context values.
              banknametext.AddParagraph(CaptionHelper.GetScreenControlCaption(48148, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The value paragraph differs from the caption paragraph only in passing True as its
              ' second argument. Every field block uses the same caption-then-value pair.
              banknametext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.BANKNAME), True, Nothing, Nothing, False, False)
              ' AddSection is the only point where a built section joins the report, and the order
              ' of these calls is the printed order. An account with all 41 field columns set
              ' prints 41 field sections, each followed by its spacer, and then the disclaimer. A
              ' section that was built but not yet added when an exception is thrown never reaches
              ' the report.
              _report.AddSection(banknametext, SpacerType.Large)
            End If

            ' Field(Of T) must name a type that matches the column's stored type. Reading an
            ' integer ID column as String, or a text column as Integer?, makes Field throw
            ' InvalidCastException rather than return Nothing. Lookup blocks read Integer?,
            ' free-text blocks read String, amounts read Decimal? and dates read Date?.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.COUNTRYID) IsNot Nothing Then
              ' Every block builds a fresh NonBreakingTextSection with the same twelve constructor
              ' arguments. A layout change made in one block does not reach the others, so each
              ' block has to be edited on its own to keep them alike.
              Dim countrytext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              ' In lookup blocks the caption paragraph is added before the lookup runs. If the
              ' lookup then throws, the section holding that caption is never passed to
              ' AddSection, so a caption cannot print without its value. This method keeps no
              ' caption cache, so with three printed accounts this caption is requested three
              ' times.
              countrytext.AddParagraph(CaptionHelper.GetScreenControlCaption(48158, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' Every lookup-backed field follows the same rule. A stored ID that resolves to zero
              ' or several rows throws and stops the report, rather than printing a blank value.
              ' The check is done before the caption's value paragraph is added.
              Dim countryData As CacheItem = RENNONOR.DataLayer.Country.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.COUNTRYID), False, False, False, Nothing)
              ' The surrounding If has already ruled out Nothing, so Country.Get is never asked
              ' for a null country ID from this block.
              If Not countryData.Success Then Throw New CacheItemException(countryData, False, False)
              ' The order Success, then IsSingleRow, then Rows(0) has to be kept. When a fetch
              ' fails, the throw on the line above exits before IsSingleRow is consulted, and
              ' Rows(0) is reached only after both checks pass.
              If Not countryData.IsSingleRow Then Throw New CacheItemException(countryData, True, False)
              ' The country name is passed exactly as read from the lookup row. Unlike the TaxFBAR
              ' columns, it is not tested for null before it is added as the value paragraph.
              countrytext.AddParagraph(countryData.Data.Rows(0).Field(Of String)(Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)
              ' The country section is added only after its lookup succeeds. A report that stops
              ' on an unmatched country ID still keeps the bank-name section added above it.
              _report.AddSection(countrytext, SpacerType.Large)
            End If

            ' Each lookup block costs one more data-layer call when its column is set. An account
            ' with every lookup column filled makes 24 calls: one TaxFBAR.Get and 23 lookups, 11
            ' of them through YNAnswer.Get.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.TSJTYPEID) IsNot Nothing Then
              Dim tsjTypetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              tsjTypetext.AddParagraph(CaptionHelper.GetScreenControlCaption(49971, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' TSJType.Get takes the ID, one Boolean and Nothing. Each lookup has its own
              ' argument list, so when a Get call is copied to another table, that table's
              ' signature has to be checked.
              Dim tsjTypeData As CacheItem = RENNONOR.DataLayer.TSJType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.TSJTYPEID), False, Nothing)
              If Not tsjTypeData.Success Then Throw New CacheItemException(tsjTypeData, False, False)
              If Not tsjTypeData.IsSingleRow Then Throw New CacheItemException(tsjTypeData, True, False)
              ' The printed value is the lookup row's name column, never the stored ID. Changing a
              ' name in the type table therefore changes this report without any change to the
              ' stored FBAR record.
              tsjTypetext.AddParagraph(tsjTypeData.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(tsjTypetext, SpacerType.Large)
            End If

            ' Free-text blocks such as this one make no data-layer call of their own and have no
            ' CacheItemException path. Their data comes only from the TaxFBAR.Get call made above.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.ACCOUNTREF) IsNot Nothing Then
              Dim accnumtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              accnumtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48147, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The account reference is passed with no format string, so its text is not
              ' reformatted by this code before printing.
              accnumtext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.ACCOUNTREF), True, Nothing, Nothing, False, False)
              _report.AddSection(accnumtext, SpacerType.Large)
            End If

            ' The branch address is one stored column and prints as a single value paragraph. This
            ' code does not split it or assemble it from parts.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.BRANCHFULLADDRESS) IsNot Nothing Then
              Dim branchtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              branchtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48183, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              branchtext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.BRANCHFULLADDRESS), True, Nothing, Nothing, False, False)
              _report.AddSection(branchtext, SpacerType.Large)
            End If

            ' No block reads any state left by another. Moving a block changes only where it
            ' prints, and this currency block can be reordered without affecting its neighbours.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTCURRENCYID) IsNot Nothing Then
              Dim accCurrtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              accCurrtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48143, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The currency code is printed rather than a currency name.
              Dim accCurrency As CacheItem = RENNONOR.DataLayer.Currency.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTCURRENCYID), False, False, Nothing)
              If Not accCurrency.Success Then Throw New CacheItemException(accCurrency, False, False)
              If Not accCurrency.IsSingleRow Then Throw New CacheItemException(accCurrency, True, False)
              ' Only CURRENCYCODE is taken from the currency row. The ACCOUNTCURRENCYID stored on
              ' the account is never printed itself.
              accCurrtext.AddParagraph(accCurrency.Data.Rows(0).Field(Of String)(Currency.Fields.CURRENCYCODE), True, Nothing, Nothing, False, False)
              _report.AddSection(accCurrtext, SpacerType.Large)
            End If

            ' The ownership type is read on its own. The joint-holder text blocks further down
            ' print whatever ownership type is stored, and no block here checks one against the
            ' other.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTOWNERSHIPTYPEID) IsNot Nothing Then
              Dim accownershiptext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              accownershiptext.AddParagraph(CaptionHelper.GetScreenControlCaption(48146, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' AccountOwnershipType.Get takes only the ID and Nothing. The signature-authority
              ' reference type, pension, pension contribution, SIP, life-insurance and TFSA
              ' lookups use the same two-argument form.
              Dim accOwnerType As CacheItem = RENNONOR.DataLayer.AccountOwnershipType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTOWNERSHIPTYPEID), Nothing)
              If Not accOwnerType.Success Then Throw New CacheItemException(accOwnerType, False, False)
              If Not accOwnerType.IsSingleRow Then Throw New CacheItemException(accOwnerType, True, False)
              ' The ownership name printed is the ACCOUNTOWNERSHIPTYPENAME of the single matched
              ' row.
              accownershiptext.AddParagraph(accOwnerType.Data.Rows(0).Field(Of String)(AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(accownershiptext, SpacerType.Large)
            End If

            ' The signature-authority first name and name are separate columns, each with its own
            ' caption. Either, both or neither may print.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYFIRSTNAME) IsNot Nothing Then
              ' The first name prints before the name only because its block comes first. The two
              ' are never joined into one paragraph or one section.
              Dim signFirstNametext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              signFirstNametext.AddParagraph(CaptionHelper.GetScreenControlCaption(49974, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              signFirstNametext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYFIRSTNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(signFirstNametext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYNAME) IsNot Nothing Then
              Dim signAuthNametext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              signAuthNametext.AddParagraph(CaptionHelper.GetScreenControlCaption(48172, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              signAuthNametext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(signAuthNametext, SpacerType.Large)
            End If

            ' The relationship text is stored free text printed without a lookup. It is not tied
            ' to the reference type printed in the next block.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYRELATIONSHIPTEXT) IsNot Nothing Then
              Dim relationshiptext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              relationshiptext.AddParagraph(CaptionHelper.GetScreenControlCaption(48174, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              relationshiptext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYRELATIONSHIPTEXT), True, Nothing, Nothing, False, False)
              _report.AddSection(relationshiptext, SpacerType.Large)
            End If

            ' The reference type and the reference number are separate columns. The type is
            ' resolved through a lookup and the number prints as stored text, and either can
            ' appear without the other.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIGNATUREAUTHORITYREFTYPEID) IsNot Nothing Then
              Dim signAuthReftext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              signAuthReftext.AddParagraph(CaptionHelper.GetScreenControlCaption(49975, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' A failure of this lookup stops the rest of this account and every later account,
              ' even when all the remaining columns are null.
              Dim sigAuthRefType As CacheItem = RENNONOR.DataLayer.SignatureAuthorityRefType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIGNATUREAUTHORITYREFTYPEID), Nothing)
              If Not sigAuthRefType.Success Then Throw New CacheItemException(sigAuthRefType, False, False)
              If Not sigAuthRefType.IsSingleRow Then Throw New CacheItemException(sigAuthRefType, True, False)
              ' The value is the SIGNATUREAUTHORITYREFTYPENAME column of the lookup row, not the
              ' reference number stored on the account.
              signAuthReftext.AddParagraph(sigAuthRefType.Data.Rows(0).Field(Of String)(SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(signAuthReftext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYREF) IsNot Nothing Then
              Dim signAuthRefNumtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              signAuthRefNumtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48173, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              signAuthRefNumtext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.SIGNATUREAUTHORITYREF), True, Nothing, Nothing, False, False)
              _report.AddSection(signAuthRefNumtext, SpacerType.Large)
            End If

            ' The joint-holder text and the joint-holder relationship text are independent
            ' columns. The relationship can print without the holder text, and the holder text
            ' without the relationship.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.JOINTACCOUNTHOLDERTEXT) IsNot Nothing Then
              Dim jntActHldrtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              jntActHldrtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48163, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              jntActHldrtext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.JOINTACCOUNTHOLDERTEXT), True, Nothing, Nothing, False, False)
              _report.AddSection(jntActHldrtext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.JOINTACCOUNTHOLDERRELATIONSHIPTEXT) IsNot Nothing Then
              Dim jntActHldrRelationtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              jntActHldrRelationtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48162, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              jntActHldrRelationtext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.JOINTACCOUNTHOLDERRELATIONSHIPTEXT), True, Nothing, Nothing, False, False)
              _report.AddSection(jntActHldrRelationtext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.FBARACCOUNTTYPEID) IsNot Nothing Then
              Dim accountTypetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              accountTypetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48160, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' FBARAccountType.Get takes an extra trailing Nothing argument that most other
              ' lookups here do not.
              Dim fbarAccountTypeData As CacheItem = RENNONOR.DataLayer.FBARAccountType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.FBARACCOUNTTYPEID), Nothing, Nothing)
              ' Even with its longer argument list, this lookup keeps the same two checks as the
              ' others. An ID with no matching type row throws before the caption section reaches
              ' the report.
              If Not fbarAccountTypeData.Success Then Throw New CacheItemException(fbarAccountTypeData, False, False)
              If Not fbarAccountTypeData.IsSingleRow Then Throw New CacheItemException(fbarAccountTypeData, True, False)
              ' The printed name is FBARACCOUNTTYPENAME from the lookup row. The free-text type in
              ' the next block is read from a different column of the account record.
              accountTypetext.AddParagraph(fbarAccountTypeData.Data.Rows(0).Field(Of String)(FBARAccountType.Fields.FBARACCOUNTTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(accountTypetext, SpacerType.Large)
            End If

            ' The free-text other account type prints independently of FBARACCOUNTTYPEID. When
            ' both are set, both appear.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.OTHERFBARACCOUNTTYPENAME) IsNot Nothing Then
              Dim otherAccountTypeText As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              otherAccountTypeText.AddParagraph(CaptionHelper.GetScreenControlCaption(48169, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              otherAccountTypeText.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.OTHERFBARACCOUNTTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(otherAccountTypeText, SpacerType.Large)
            End If

            ' The pension type and the pension contribution type are looked up in two separate
            ' tables. A stored contribution type prints even when no pension type is stored.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.PENSIONTYPEID) IsNot Nothing Then
              Dim pensiontext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              pensiontext.AddParagraph(CaptionHelper.GetScreenControlCaption(48171, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim pensionTypeData As CacheItem = RENNONOR.DataLayer.PensionType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.PENSIONTYPEID), Nothing)
              If Not pensionTypeData.Success Then Throw New CacheItemException(pensionTypeData, False, False)
              If Not pensionTypeData.IsSingleRow Then Throw New CacheItemException(pensionTypeData, True, False)
              ' The value is PENSIONTYPENAME from the PensionType row matched by the stored ID.
              pensiontext.AddParagraph(pensionTypeData.Data.Rows(0).Field(Of String)(PensionType.Fields.PENSIONTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(pensiontext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.PENSIONCONTRIBUTIONTYPEID) IsNot Nothing Then
              Dim plnContribtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              plnContribtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48170, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim pensionContribType As CacheItem = RENNONOR.DataLayer.PensionContributionType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.PENSIONCONTRIBUTIONTYPEID), Nothing)
              If Not pensionContribType.Success Then Throw New CacheItemException(pensionContribType, False, False)
              If Not pensionContribType.IsSingleRow Then Throw New CacheItemException(pensionContribType, True, False)
              ' The value is PENSIONCONTRIBUTIONTYPENAME from its own lookup row and does not
              ' depend on the pension type above.
              plnContribtext.AddParagraph(pensionContribType.Data.Rows(0).Field(Of String)(PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(plnContribtext, SpacerType.Large)
            End If

            ' The UK contract-based group pension answer is the first yes/no block. Each yes/no
            ' block stores a YNAnswer ID rather than text, and the printed value is the
            ' YNANSWERNAME of the matched row.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.UKCONTRACTBASEDGROUPPENSIONYNANSWERID) IsNot Nothing Then
              Dim contractBtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              contractBtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48181, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' YNAnswer.Get takes the answer ID as its second argument, after a leading False,
              ' unlike the other lookups here, which take the ID first. Keep this argument order
              ' when copying a yes/no block.
              Dim contractBtype As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.UKCONTRACTBASEDGROUPPENSIONYNANSWERID), False, Nothing)
              ' A yes/no ID with no row in YNAnswer throws, as any other lookup does. An
              ' unanswered question shows up only as a null column, and then the whole block is
              ' skipped.
              If Not contractBtype.Success Then Throw New CacheItemException(contractBtype, False, False)
              If Not contractBtype.IsSingleRow Then Throw New CacheItemException(contractBtype, True, False)
              ' The yes/no wording comes from the YNAnswer row. Every yes/no block prints whatever
              ' text that table holds for the stored ID.
              contractBtext.AddParagraph(contractBtype.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(contractBtext, SpacerType.Large)
            End If

            ' The SIP type and the SIP criteria answer are separate columns. The type goes through
            ' SIPType.Get and the criteria through YNAnswer.Get, and neither block checks the
            ' other.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIPTYPEID) IsNot Nothing Then
              Dim sipTypetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              sipTypetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48176, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim sipTypeData As CacheItem = RENNONOR.DataLayer.SIPType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIPTYPEID), Nothing)
              If Not sipTypeData.Success Then Throw New CacheItemException(sipTypeData, False, False)
              If Not sipTypeData.IsSingleRow Then Throw New CacheItemException(sipTypeData, True, False)
              ' The value is SIPTYPENAME from the SIPType row.
              sipTypetext.AddParagraph(sipTypeData.Data.Rows(0).Field(Of String)(SIPType.Fields.SIPTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(sipTypetext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIPCRITERIAYNANSWERID) IsNot Nothing Then
              Dim sipCriteriatext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              sipCriteriatext.AddParagraph(CaptionHelper.GetScreenControlCaption(48175, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' This YNAnswer.Get call repeats the pattern False, ID, False, Nothing. Between
              ' yes/no blocks only the field constant and the control number passed to
              ' GetScreenControlCaption change, so a new yes/no field needs just those two values
              ' swapped.
              Dim sipCriteriaData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.SIPCRITERIAYNANSWERID), False, Nothing)
              If Not sipCriteriaData.Success Then Throw New CacheItemException(sipCriteriaData, False, False)
              If Not sipCriteriaData.IsSingleRow Then Throw New CacheItemException(sipCriteriaData, True, False)
              sipCriteriatext.AddParagraph(sipCriteriaData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(sipCriteriatext, SpacerType.Large)
            End If

            ' The life insurance type uses the short lookup form of ID then Nothing, and it prints
            ' LIFEINSURANCETYPENAME.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.LIFEINSURANCETYPEID) IsNot Nothing Then
              Dim lifeInsurancetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              lifeInsurancetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48164, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim lifeInsuranceData As CacheItem = RENNONOR.DataLayer.LifeInsuranceType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.LIFEINSURANCETYPEID), Nothing)
              If Not lifeInsuranceData.Success Then Throw New CacheItemException(lifeInsuranceData, False, False)
              If Not lifeInsuranceData.IsSingleRow Then Throw New CacheItemException(lifeInsuranceData, True, False)
              lifeInsurancetext.AddParagraph(lifeInsuranceData.Data.Rows(0).Field(Of String)(LifeInsuranceType.Fields.LIFEINSURANCETYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(lifeInsurancetext, SpacerType.Large)
            End If

            ' The ID is read from the account's TAXPREFERREDSAVINGSACCOUNTTYPEID column, but the
            ' value printed is the lookup row's TAXPREFERREDSAVINGSACCOUNTTYPENAME.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID) IsNot Nothing Then
              Dim prefAccountTypetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              prefAccountTypetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48178, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' TaxPreferredSavingsAccountType.Get also takes two trailing Nothing arguments,
              ' matching FBARAccountType.Get.
              Dim taxPrefSavingsAccountType As CacheItem = RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID), Nothing, Nothing)
              If Not taxPrefSavingsAccountType.Success Then Throw New CacheItemException(taxPrefSavingsAccountType, False, False)
              If Not taxPrefSavingsAccountType.IsSingleRow Then Throw New CacheItemException(taxPrefSavingsAccountType, True, False)
              prefAccountTypetext.AddParagraph(taxPrefSavingsAccountType.Data.Rows(0).Field(Of String)(TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(prefAccountTypetext, SpacerType.Large)
            End If

            ' The TFSA type is resolved through CanadianTFSAType.Get. The Canadian threshold
            ' answer in the next block is a yes/no field stored independently of it.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CANADIANTFSATYPEID) IsNot Nothing Then
              Dim candnTFSATypetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              candnTFSATypetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48155, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim TFSATypeData As CacheItem = RENNONOR.DataLayer.CanadianTFSAType.Get(fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CANADIANTFSATYPEID), Nothing)
              If Not TFSATypeData.Success Then Throw New CacheItemException(TFSATypeData, False, False)
              If Not TFSATypeData.IsSingleRow Then Throw New CacheItemException(TFSATypeData, True, False)
              candnTFSATypetext.AddParagraph(TFSATypeData.Data.Rows(0).Field(Of String)(CanadianTFSAType.Fields.CANADIANTFSATYPENAME), True, Nothing, Nothing, False, False)
              _report.AddSection(candnTFSATypetext, SpacerType.Large)
            End If

            ' This is a yes/no block like the others. A TFSA type is not needed for it to print,
            ' and it is not hidden when one is set.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CANADIANRESPTHRESHOLDYNANSWERID) IsNot Nothing Then
              Dim canRespThresoldtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              canRespThresoldtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48152, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim canRespThresholdData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CANADIANRESPTHRESHOLDYNANSWERID), False, Nothing)
              If Not canRespThresholdData.Success Then Throw New CacheItemException(canRespThresholdData, False, False)
              If Not canRespThresholdData.IsSingleRow Then Throw New CacheItemException(canRespThresholdData, True, False)
              canRespThresoldtext.AddParagraph(canRespThresholdData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(canRespThresoldtext, SpacerType.Large)
            End If

            ' The UK cash ISA answer uses the same YNAnswer lookup and prints regardless of the
            ' tax-preferred savings type shown above.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.UKCASHISAYNANSWERID) IsNot Nothing Then
              Dim ukcashIsatext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              ukcashIsatext.AddParagraph(CaptionHelper.GetScreenControlCaption(48180, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim ukcashIsaData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.UKCASHISAYNANSWERID), False, Nothing)
              If Not ukcashIsaData.Success Then Throw New CacheItemException(ukcashIsaData, False, False)
              If Not ukcashIsaData.IsSingleRow Then Throw New CacheItemException(ukcashIsaData, True, False)
              ukcashIsatext.AddParagraph(ukcashIsaData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(ukcashIsatext, SpacerType.Large)
            End If

            ' The two other-account yes/no blocks, medical and then criteria, print in that order
            ' with separate captions. Neither depends on OTHERFBARACCOUNTTYPENAME being set.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OTHERACCOUNTMEDICALYNANSWERID) IsNot Nothing Then
              Dim othAcntMedicaltext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              othAcntMedicaltext.AddParagraph(CaptionHelper.GetScreenControlCaption(48168, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim othAcntMedicalData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OTHERACCOUNTMEDICALYNANSWERID), False, Nothing)
              If Not othAcntMedicalData.Success Then Throw New CacheItemException(othAcntMedicalData, False, False)
              If Not othAcntMedicalData.IsSingleRow Then Throw New CacheItemException(othAcntMedicalData, True, False)
              othAcntMedicaltext.AddParagraph(othAcntMedicalData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(othAcntMedicaltext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OTHERACCOUNTCRITERIAYNANSWERID) IsNot Nothing Then
              Dim othAcntcriteriatext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              othAcntcriteriatext.AddParagraph(CaptionHelper.GetScreenControlCaption(48167, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim othAcntcriteriaData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OTHERACCOUNTCRITERIAYNANSWERID), False, Nothing)
              If Not othAcntcriteriaData.Success Then Throw New CacheItemException(othAcntcriteriaData, False, False)
              If Not othAcntcriteriaData.IsSingleRow Then Throw New CacheItemException(othAcntcriteriaData, True, False)
              othAcntcriteriatext.AddParagraph(othAcntcriteriaData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(othAcntcriteriatext, SpacerType.Large)
            End If

            ' The shares answer and the year-end-cash answer come before the cash amount. None of
            ' these blocks reads another's column.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTINCLUDESSHARESYNANSWERID) IsNot Nothing Then
              Dim acntIncludeSharesText As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              acntIncludeSharesText.AddParagraph(CaptionHelper.GetScreenControlCaption(48145, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim acntIncludeSharesData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTINCLUDESSHARESYNANSWERID), False, Nothing)
              If Not acntIncludeSharesData.Success Then Throw New CacheItemException(acntIncludeSharesData, False, False)
              If Not acntIncludeSharesData.IsSingleRow Then Throw New CacheItemException(acntIncludeSharesData, True, False)
              acntIncludeSharesText.AddParagraph(acntIncludeSharesData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(acntIncludeSharesText, SpacerType.Large)
            End If

            ' A null year-end-cash answer skips only this block. ACCOUNTCASHAMT below is still
            ' read and printed if it is set.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTHOLDSYEARENDCASHYNANSWERID) IsNot Nothing Then
              Dim acntHoldsyearEndCashtext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              acntHoldsyearEndCashtext.AddParagraph(CaptionHelper.GetScreenControlCaption(48144, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim acntHoldsyearEndCashData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.ACCOUNTHOLDSYEARENDCASHYNANSWERID), False, Nothing)
              If Not acntHoldsyearEndCashData.Success Then Throw New CacheItemException(acntHoldsyearEndCashData, False, False)
              If Not acntHoldsyearEndCashData.IsSingleRow Then Throw New CacheItemException(acntHoldsyearEndCashData, True, False)
              acntHoldsyearEndCashtext.AddParagraph(acntHoldsyearEndCashData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(acntHoldsyearEndCashtext, SpacerType.Large)
            End If

            ' Only null hides an amount. A stored zero is non-null and prints as "0.00".
            If fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.ACCOUNTCASHAMT) IsNot Nothing Then
              ' The caption paragraph of an amount block uses the same flags as every other
              ' caption. Only the value paragraph differs.
              Dim accCashAmttext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              accCashAmttext.AddParagraph(CaptionHelper.GetScreenControlCaption(48142, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The format "{0:###,0.00}" always shows two decimals and groups thousands. In a
              ' culture using comma grouping, 1234567.5 prints as "1,234,567.50" and -1234.5 as
              ' "-1,234.50". Amount paragraphs pass True in the fifth argument, while the date
              ' paragraphs pass True in the sixth. Copy the flags together with the format string.
              accCashAmttext.AddParagraph(fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.ACCOUNTCASHAMT), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(accCashAmttext, SpacerType.Large)
            End If

            ' The cash amount, the highest peak balance and the year-end balance are three
            ' independent columns. This code does not compare them, and each prints on its own
            ' null check.
            If fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.HIGHESTPEAKBALANCE) IsNot Nothing Then
              Dim highestPeakBaltext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              highestPeakBaltext.AddParagraph(CaptionHelper.GetScreenControlCaption(48161, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The value is passed as a Decimal? together with the amount format. In a culture
              ' with comma grouping, 1000 prints as "1,000.00" and 12.3 as "12.30".
              highestPeakBaltext.AddParagraph(fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.HIGHESTPEAKBALANCE), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(highestPeakBaltext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.YEARENDBALANCE) IsNot Nothing Then
              Dim yearEndBaltext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              yearEndBaltext.AddParagraph(CaptionHelper.GetScreenControlCaption(48182, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The balances printed in this block and the two above are the stored values, shown
              ' unconverted. The US dollar versions further down are separate stored columns, not
              ' computed here.
              yearEndBaltext.AddParagraph((fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.YEARENDBALANCE)), True, Nothing, "{0:###,0.00}", True, False)
              ' As in every other block, the large spacer is passed to AddSection. The disclaimer
              ' later supplies its spacer as the last AddTextSection argument instead.
              _report.AddSection(yearEndBaltext, SpacerType.Large)
            End If

            ' The opened-this-year answer prints before the open date, and the closed-this-year
            ' answer before the close date, so each pair appears in answer-then-date order.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OPENEDTHISYEARYNANSWERID) IsNot Nothing Then
              Dim opendThisyearText As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              opendThisyearText.AddParagraph(CaptionHelper.GetScreenControlCaption(48166, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim opendThisyearData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.OPENEDTHISYEARYNANSWERID), False, Nothing)
              If Not opendThisyearData.Success Then Throw New CacheItemException(opendThisyearData, False, False)
              If Not opendThisyearData.IsSingleRow Then Throw New CacheItemException(opendThisyearData, True, False)
              opendThisyearText.AddParagraph(opendThisyearData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(opendThisyearText, SpacerType.Large)
            End If

            ' The open date prints whenever it is set, independently of the opened-this-year
            ' answer above. The code does not cross-check the two, and the same applies to the
            ' close date and the closed-this-year answer.
            If fbarData.Data.Rows(0).Field(Of Date?)(TaxFBAR.Fields.OPENDATE) IsNot Nothing Then
              ' Dates are read as Date?. A DBNull open date skips the block, and any stored date
              ' prints through the date format.
              Dim opendatetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              opendatetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48165, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              ' The format "{0:dd MMM yyyy}" pads the day to two digits, so day 5 prints as "05".
              ' It is followed by the abbreviated month name, taken from the formatting culture,
              ' and a four-digit year.
              opendatetext.AddParagraph(fbarData.Data.Rows(0).Field(Of Date?)(TaxFBAR.Fields.OPENDATE), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(opendatetext, SpacerType.Large)
            End If

            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CLOSEDTHISYEARYNANSWERID) IsNot Nothing Then
              Dim closedThisyearText As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              closedThisyearText.AddParagraph(CaptionHelper.GetScreenControlCaption(48157, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim closedThisyearData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.CLOSEDTHISYEARYNANSWERID), False, Nothing)
              If Not closedThisyearData.Success Then Throw New CacheItemException(closedThisyearData, False, False)
              If Not closedThisyearData.IsSingleRow Then Throw New CacheItemException(closedThisyearData, True, False)
              closedThisyearText.AddParagraph(closedThisyearData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(closedThisyearText, SpacerType.Large)
            End If

            ' The close date uses the same format string and flags as the open date, so the two
            ' dates always print in the same form.
            If fbarData.Data.Rows(0).Field(Of Date?)(TaxFBAR.Fields.CLOSEDATE) IsNot Nothing Then
              Dim closedatetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              closedatetext.AddParagraph(CaptionHelper.GetScreenControlCaption(48156, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              closedatetext.AddParagraph(fbarData.Data.Rows(0).Field(Of Date?)(TaxFBAR.Fields.CLOSEDATE), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(closedatetext, SpacerType.Large)
            End If

            ' The earned-interest answer is the last block printed in the default colour. Every
            ' block after it passes Color.Blue.
            If fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.EARNTINTERESTINCOMEYNANSWERID) IsNot Nothing Then
              Dim earnIntIncometext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              earnIntIncometext.AddParagraph(CaptionHelper.GetScreenControlCaption(48159, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
              Dim earnIntIncomeData As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, fbarData.Data.Rows(0).Field(Of Integer?)(TaxFBAR.Fields.EARNTINTERESTINCOMEYNANSWERID), False, Nothing)
              If Not earnIntIncomeData.Success Then Throw New CacheItemException(earnIntIncomeData, False, False)
              If Not earnIntIncomeData.IsSingleRow Then Throw New CacheItemException(earnIntIncomeData, True, False)
              earnIntIncometext.AddParagraph(earnIntIncomeData.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
              _report.AddSection(earnIntIncometext, SpacerType.Large)
            End If

            ' From here to the disclaimer, the third AddParagraph argument is Color.Blue instead
            ' of Nothing. This keeps the exchange-rate text and the US dollar amounts in the same
            ' colour as the disclaimer text that follows them.
            If fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.TREASURYEXCHANGERATETEXT) IsNot Nothing Then
              ' The exchange-rate text is stored text, not a rate computed here. Nothing in this
              ' method multiplies an amount by a rate.
              Dim treaExchangeRatetext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              treaExchangeRatetext.AddParagraph(CaptionHelper.GetScreenControlCaption(51180, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
              ' The caption paragraph and the value paragraph both pass Color.Blue, so each blue
              ' block's caption is coloured as well as its value.
              treaExchangeRatetext.AddParagraph(fbarData.Data.Rows(0).Field(Of String)(TaxFBAR.Fields.TREASURYEXCHANGERATETEXT), True, Color.Blue, Nothing, False, False)
              _report.AddSection(treaExchangeRatetext, SpacerType.Large)
            End If

            ' These variable names repeat those of the local-currency balance blocks. Each is
            ' declared inside its own If block, so the names do not clash.
            If fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.USDHIGHESTPEAKBALANCE) IsNot Nothing Then
              ' The US dollar peak balance prints on its own column. A null local peak balance
              ' does not hide it, and a set local balance does not require it.
              Dim highestPeakBaltext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              highestPeakBaltext.AddParagraph(CaptionHelper.GetScreenControlCaption(49800, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
              ' This value paragraph combines Color.Blue with the amount format and the
              ' fifth-argument flag. The format gives the same two-decimal grouped text as the
              ' local amounts.
              highestPeakBaltext.AddParagraph(fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.USDHIGHESTPEAKBALANCE), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(highestPeakBaltext, SpacerType.Large)
            End If

            ' The US dollar year-end balance is likewise independent of the local year-end
            ' balance.
            If fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.USDYEARENDBALANCE) IsNot Nothing Then
              Dim yearEndBaltext As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              yearEndBaltext.AddParagraph(CaptionHelper.GetScreenControlCaption(49801, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
              ' The extra parentheses around the value make it an expression, so Visual Basic
              ' passes a copy even to a ByRef parameter. The printed value is the same as in
              ' blocks written without them.
              yearEndBaltext.AddParagraph((fbarData.Data.Rows(0).Field(Of Decimal?)(TaxFBAR.Fields.USDYEARENDBALANCE)), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(yearEndBaltext, SpacerType.Large)
            End If

            ' The disclaimer is added once per printed account and unconditionally. It appears
            ' even when the account has no exchange-rate text and no US dollar amounts.
            _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.TB, False, False, Nothing, Color.Blue, Nothing, False, False, False, 0, Nothing, SpacerType.Large)
            ' The vertical spacer separates the disclaimer from the following separator line or
            ' the next account.
            _report.AddVerticalSpacerSection(1, Nothing, False)

            ' This check runs after the disclaimer and spacer, so the separator line falls below
            ' them and outside the account's own block.
            If GeneralHelpers.IsNotLast(row) Then 'Just add a seperator line between each record if more than one
              ' AddVerticalLineSection takes no arguments. When IsNotLast returns False for this
              ' row, no line is added, and the FBAR part ends with this account's disclaimer and
              ' vertical spacer.
              _report.AddVerticalLineSection()
            End If

          End If

        Next

      End If

    End Sub

#End Region

  End Class
End Namespace
