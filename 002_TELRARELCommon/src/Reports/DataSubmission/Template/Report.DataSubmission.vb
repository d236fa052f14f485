' Renders the marital-status part of a tax-return data-submission report: the method reads one
' marital-status row for the return held in the class's _taxReturnID field and appends a heading,
' then one caption-and-answer section per filled-in field, to the shared _report object. Captions
' come from CaptionHelper using the client, return type, tax year, include-spouse and workflow
' fields. Stored ids are turned into display names by looking them up in the data layer. The order
' of the blocks in the method is the order the answers print in. Any failed or ambiguous lookup
' throws CacheItemException and stops the rest of the section.
Imports System.Drawing
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports Silos = TELRAREL.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Enumerations
Imports RalnoRo.Reporting.Extensions
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template

  Partial Public Class Report

#Region " Taxation Sections "

    ''' <summary>
    ''' Builds the marital-status part of the report. It renders nothing when the question screen
    ''' has no data, and otherwise always ends with a spacer. Each answered field becomes its own
    ''' NonBreakingTextSection. The caption goes in first with a False flag and the answer follows
    ''' with a True flag, and this pattern is kept the same in every block.
    ''' </summary>
    Private Sub TaxReturn_MaritalStatus()
      ' Fetches the question-screen data for this return to decide whether the section appears at
      ' all. A failed fetch throws rather than silently omitting the section.
      Dim ciQS As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 3)
      If Not ciQS.Success Then Throw New CacheItemException(ciQS, False, False)
      ' An empty result skips everything, including the heading and the trailing spacer, so the
      ' report shows no trace of this section.
      If ciQS.IsEmpty Then Exit Sub

      ' The heading is added only after the question-screen check has passed. Because it is added
      ' before the row is read, a later exception leaves the heading already in _report.
      _report.AddTextSection("Marital Status", , , , True, False, 10, Color.Black, Color.LightGray)
      ' The marital-status row itself is mandatory once the screen has data. A failed read and a
      ' result that is not exactly one row both throw. The two throws differ only in their second
      ' argument.
      Dim ciTM As CacheItem = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Get(_taxReturnID)
      If Not ciTM.Success Then Throw New CacheItemException(ciTM, False, False)
      If Not ciTM.IsSingleRow Then Throw New CacheItemException(ciTM, True, False)
      ' Row 0 is the only row, as the IsSingleRow check just guaranteed.
      Dim drTM As DataRow = ciTM.Data.Rows(0)

      ' Set to True by every block below that adds an answer, and read once at the end to decide
      ' whether to print the placeholder text. Without it, a heading with no answers under it
      ' would be left bare.
      Dim openedNonBreakingSection = False
      ' Nullable id fields are tested with HasValue, so only a database null skips the block. An
      ' id of zero would still go on to the lookup.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSID).HasValue Then
        ' A fresh section is created for each answer, so a caption and its value sit in one
        ' section object and are added to the report together.
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36346, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ' The stored id is resolved to a display name. A missing or duplicated lookup row throws
        ' and aborts the rest of the section. Any answers already added stay in _report.
        Dim ciMS As CacheItem = RENNONOR.DataLayer.MaritalStatus.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSID))
        If Not ciMS.Success Then Throw New CacheItemException(ciMS, False, False)
        If Not ciMS.IsSingleRow Then Throw New CacheItemException(ciMS, True, False)
        Dim drMS As DataRow = ciMS.Data.Rows(0)
        ' Only the name column of the looked-up row is printed, never the raw id.
        ts.AddParagraph(drMS.Field(Of String)(Silos.MaritalStatus.Fields.MARITALSTATUSNAME), True)
        _report.AddSection(ts)
      End If

      ' Text fields are tested against Nothing, which is what Field(Of String) returns for a
      ' database null. Non-null text, even if empty, still gets its own section.
      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSTEXT) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36347, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSTEXT), True)
        _report.AddSection(ts)
      End If

      ' The spouse's first, middle and last names each get their own section and caption, so any
      ' subset of them can appear.
      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFIRSTNAME) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36360, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFIRSTNAME), True)
        _report.AddSection(ts)
      End If

      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEMIDDLENAME) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44554, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEMIDDLENAME), True)
        _report.AddSection(ts)
      End If

      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELASTNAME) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37660, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELASTNAME), True)
        _report.AddSection(ts)
      End If

      ' This is the first of the yes/no answers. These are resolved through YNAnswer.Get with the
      ' same False, id, False arguments and print YNANSWERNAME. The same block shape repeats for
      ' the other yes/no fields further down.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEAMERICANORGREENCARDYNANSWERID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44548, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciYO As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEAMERICANORGREENCARDYNANSWERID), False)
        If Not ciYO.Success Then Throw New CacheItemException(ciYO, False, False)
        If Not ciYO.IsSingleRow Then Throw New CacheItemException(ciYO, True, False)
        Dim drYO As DataRow = ciYO.Data.Rows(0)
        ts.AddParagraph(drYO.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(ts)
      End If

      ' The nationality type is resolved through its own lookup table and printed as
      ' NATIONALITYTYPENAME.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYTYPEID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44558, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciST As CacheItem = RENNONOR.DataLayer.NationalityType.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYTYPEID))
        If Not ciST.Success Then Throw New CacheItemException(ciST, False, False)
        If Not ciST.IsSingleRow Then Throw New CacheItemException(ciST, True, False)
        Dim drST As DataRow = ciST.Data.Rows(0)
        ts.AddParagraph(drST.Field(Of String)(Silos.NationalityType.Fields.NATIONALITYTYPENAME), True)
        _report.AddSection(ts)
      End If

      ' The three nationality-country slots are independent. Each is tested on its own, so a value
      ' in the second or third slot prints even when the first is empty.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY1ID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44555, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ' Country.Get is called with the id followed by three False flags, and all three slots use
        ' the same arguments. Only COUNTRYNAME is shown.
        Dim ciSS As CacheItem = RENNONOR.DataLayer.Country.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY1ID), False, False, False)
        If Not ciSS.Success Then Throw New CacheItemException(ciSS, False, False)
        If Not ciSS.IsSingleRow Then Throw New CacheItemException(ciSS, True, False)
        Dim drSS As DataRow = ciSS.Data.Rows(0)
        ts.AddParagraph(drSS.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True)
        _report.AddSection(ts)
      End If

      ' This is the second nationality-country slot. It has its own caption but the same lookup as
      ' the first.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY2ID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44556, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciSS As CacheItem = RENNONOR.DataLayer.Country.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY2ID), False, False, False)
        If Not ciSS.Success Then Throw New CacheItemException(ciSS, False, False)
        If Not ciSS.IsSingleRow Then Throw New CacheItemException(ciSS, True, False)
        Dim drSS As DataRow = ciSS.Data.Rows(0)
        ts.AddParagraph(drSS.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True)
        _report.AddSection(ts)
      End If

      ' This is the third nationality-country slot, handled exactly like the other two.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY3ID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44557, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciSS As CacheItem = RENNONOR.DataLayer.Country.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY3ID), False, False, False)
        If Not ciSS.Success Then Throw New CacheItemException(ciSS, False, False)
        If Not ciSS.IsSingleRow Then Throw New CacheItemException(ciSS, True, False)
        Dim drSS As DataRow = ciSS.Data.Rows(0)
        ts.AddParagraph(drSS.Field(Of String)(Silos.Country.Fields.COUNTRYNAME), True)
        _report.AddSection(ts)
      End If

      ' This is a separate yes/no field from the earlier one, with its own caption and its own
      ' stored answer id.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEGREENCARDYNANSWERID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36361, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciYO As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEGREENCARDYNANSWERID), False)
        If Not ciYO.Success Then Throw New CacheItemException(ciYO, False, False)
        If Not ciYO.IsSingleRow Then Throw New CacheItemException(ciYO, True, False)
        Dim drYO As DataRow = ciYO.Data.Rows(0)
        ts.AddParagraph(drYO.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(ts)
      End If

      ' The stored value is printed as it stands, with no lookup.
      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.COMPOSITESPOUSESOCIALSECURITYNO) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37639, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ' Unlike the plain text answers, this value is passed with a Nothing argument and a
        ' grouping pattern. How the pattern is applied to the text depends on AddParagraph.
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.COMPOSITESPOUSESOCIALSECURITYNO), True, Nothing, "{0:aaa-aa-aaaa}")
        _report.AddSection(ts)
      End If

      ' This is a yes/no answer stored on the row. It is separate from the _inclSpouse_IsYes field
      ' that is passed into every caption lookup.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.INCLSPOUSEYNANSWERID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36342, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciYO As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.INCLSPOUSEYNANSWERID), False)
        If Not ciYO.Success Then Throw New CacheItemException(ciYO, False, False)
        If Not ciYO.IsSingleRow Then Throw New CacheItemException(ciYO, True, False)
        Dim drYO As DataRow = ciYO.Data.Rows(0)
        ts.AddParagraph(drYO.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(ts)
      End If

      ' The lived-with choice is resolved through the LivedWith table. Its start and end dates
      ' follow as separate optional blocks.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49732, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciSL As CacheItem = RENNONOR.DataLayer.LivedWith.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHID))
        If Not ciSL.Success Then Throw New CacheItemException(ciSL, False, False)
        If Not ciSL.IsSingleRow Then Throw New CacheItemException(ciSL, True, False)
        Dim drSL As DataRow = ciSL.Data.Rows(0)
        ts.AddParagraph(drSL.Field(Of String)(Silos.LivedWith.Fields.LIVEDWITHNAME), True)
        _report.AddSection(ts)
      End If

      ' Date fields are checked with HasValue. Each bound of a date range prints on its own, so a
      ' start without an end, or the other way round, is allowed.
      If drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHSTARTDATE).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49733, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ' The date is turned into text with CStr and passed together with a day-month-year pattern
        ' and the flags False and True. Every date block in this method uses this same argument
        ' combination.
        ts.AddParagraph(CStr(drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHSTARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
        _report.AddSection(ts)
      End If

      ' This is the end date of the lived-with period, rendered the same way as its start date.
      If drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHENDDATE).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49731, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(CStr(drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHENDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
        _report.AddSection(ts)
      End If

      ' This yes/no answer is followed by its own optional start and end dates. They are not
      ' checked against it, so dates can print even when the answer is blank.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSYNANSWERID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44553, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciYO As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSYNANSWERID), False)
        If Not ciYO.Success Then Throw New CacheItemException(ciYO, False, False)
        If Not ciYO.IsSingleRow Then Throw New CacheItemException(ciYO, True, False)
        Dim drYO As DataRow = ciYO.Data.Rows(0)
        ts.AddParagraph(drYO.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(ts)
      End If

      ' The start and end dates here follow the same independent, null-skipping pattern as the
      ' lived-with dates.
      If drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSSTARTDATE).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44552, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(CStr(drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSSTARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
        _report.AddSection(ts)
      End If

      If drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSENDDATE).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44551, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(CStr(drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSENDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
        _report.AddSection(ts)
      End If

      ' The visa type id and the free-text visa field are separate blocks, so both can appear
      ' together.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPEID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44560, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciVT As CacheItem = RENNONOR.DataLayer.VisaType.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPEID))
        If Not ciVT.Success Then Throw New CacheItemException(ciVT, False, False)
        If Not ciVT.IsSingleRow Then Throw New CacheItemException(ciVT, True, False)
        Dim drVT As DataRow = ciVT.Data.Rows(0)
        ts.AddParagraph(drVT.Field(Of String)(Silos.VisaType.Fields.VISATYPENAME), True)
        _report.AddSection(ts)
      End If

      ' This free-text field is printed as entered, with no lookup.
      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPETEXT) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49792, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPETEXT), True)
        _report.AddSection(ts)
      End If

      ' The birth date uses the same CStr-plus-pattern call as the other dates.
      If drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEBIRTHDATE).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37638, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(CStr(drTM.Field(Of Date?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEBIRTHDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
        _report.AddSection(ts)
      End If

      ' Occupation and email are plain text fields, printed as stored whenever they are not null.
      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEOCCUPATION) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44559, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEOCCUPATION), True)
        _report.AddSection(ts)
      End If

      If drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEEMAILADDRESS) IsNot Nothing Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44549, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        ts.AddParagraph(drTM.Field(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEEMAILADDRESS), True)
        _report.AddSection(ts)
      End If

      ' The deduction choice is resolved through the SpouseDeduction table and printed as
      ' SPOUSEDEDUCTIONNAME.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEDEDUCTIONID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36358, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciDE As CacheItem = RENNONOR.DataLayer.SpouseDeduction.Get(drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEDEDUCTIONID))
        If Not ciDE.Success Then Throw New CacheItemException(ciDE, False, False)
        If Not ciDE.IsSingleRow Then Throw New CacheItemException(ciDE, True, False)
        Dim drDE As DataRow = ciDE.Data.Rows(0)
        ts.AddParagraph(drDE.Field(Of String)(Silos.SpouseDeduction.Fields.SPOUSEDEDUCTIONNAME), True)
        _report.AddSection(ts)
      End If

      ' This is the last yes/no answer and the last field rendered. Any block added after it would
      ' print after this answer.
      If drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFOREIGNINCOMEYNANSWERID).HasValue Then
        Dim ts As New NonBreakingTextSection(_report.PageType)
        openedNonBreakingSection = True
        ts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44550, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
        Dim ciYO As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, drTM.Field(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFOREIGNINCOMEYNANSWERID), False)
        If Not ciYO.Success Then Throw New CacheItemException(ciYO, False, False)
        If Not ciYO.IsSingleRow Then Throw New CacheItemException(ciYO, True, False)
        Dim drYO As DataRow = ciYO.Data.Rows(0)
        ts.AddParagraph(drYO.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(ts)
      End If

      ' This is reached only when the row exists but every tested field was null. The heading then
      ' gets a single placeholder line instead of standing empty.
      If openedNonBreakingSection = False Then

        ' If no answers were given, the report shows that no answers were provided
        _report.AddTextSection("No answers provided")

      End If

      ' A one-unit spacer separates this section from whatever the report adds next. It is added
      ' on both the answered and the unanswered paths, but not when the early exit was taken.
      _report.AddVerticalSpacerSection(1)

    End Sub

#End Region

  End Class

End Namespace
