' Builds one of two reports for a single tax return: a full data submission report, or a shorter
' consent summary chosen by a flag fixed at construction. The constructor loads the return's
' summary row through the data layer and throws a CacheItemException as soon as any required load
' fails. It then copies client and return details into read-only fields. GenerateReport creates a
' new A4 portrait report and calls the section builders in a fixed sequence, and that sequence is
' the order of the output. The same consent flag decides both which data the constructor loads and
' which sections GenerateReport emits, so construction must succeed before any rendering.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Imports TELRAREL.Common.DAL.Framework

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Chosen once in the constructor and reused by the page header and the document file name,
        ''' so both always show the same title.
        ''' </summary>
        Private ReadOnly _reportTitle As String
        ''' <summary>
        ''' Fixed at construction. It controls which data is loaded in the constructor and which
        ''' sections GenerateReport emits, and the two checks must stay in step.
        ''' </summary>
        Private ReadOnly _isConsentOnly As Boolean
        ''' <summary>
        ''' May be Nothing. The footer tests for that and drops the separator instead of printing an
        ''' empty reference.
        ''' </summary>
        Private ReadOnly _clientRef As String
        Private ReadOnly _clientName As String
        ''' <summary>
        ''' Leads the document file name, so files for different clients group by this value rather
        ''' than by the display name.
        ''' </summary>
        Private ReadOnly _clientSortName As String
        ''' <summary>
        ''' Must hold exactly one row. Its Data table is read field by field in the constructor and
        ''' is also bound directly to the cover page list.
        ''' </summary>
        Private ReadOnly _taxReturn_DataSubmissionReportCacheItem As CacheItem
        ''' <summary>
        ''' Assigned only when the report is not consent-only, so it stays Nothing in consent-only
        ''' mode. GenerateReport reads it only inside the matching branch.
        ''' </summary>
        Private ReadOnly _taxReturnFileCacheItem As CacheItem

        ''' <summary>
        ''' Set once in the constructor as "&lt;sort name&gt; - &lt;title&gt; &lt;tax year&gt;".
        ''' When the tax year is Nothing, the interpolation leaves it blank and the name ends with a
        ''' space.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName


#Region " Instantiation "

        ''' <summary>
        ''' The nullable id is passed unchanged to every data layer query. Any failed load raises an
        ''' exception from here, so a constructed instance always has its summary row.
        ''' </summary>
        Public Sub New(taxReturnID As Integer?, Optional isConsentOnly As Boolean = False)
            _taxReturnID = taxReturnID
            _isConsentOnly = isConsentOnly

            ' Runs before any data is fetched, so caption setup is in place before the report is
            ' built.
            Helpers.CaptionHelper.Initialise()

            _taxReturn_DataSubmissionReportCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.Get(taxReturnID)
            ' The load-failure check comes first. The row-count check below passes True as its
            ' second argument, which sets that error apart from a plain failure.
            If Not _taxReturn_DataSubmissionReportCacheItem.Success Then Throw New Structures.CacheItemException(_taxReturn_DataSubmissionReportCacheItem, False, False)
            ' The Rows(0) reads that follow depend on this: an empty result or more than one row
            ' stops construction here.
            If Not _taxReturn_DataSubmissionReportCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_taxReturn_DataSubmissionReportCacheItem, True, False)

            ' Nullable Field reads turn database nulls into Nothing. The Boolean read on the next
            ' line has no such allowance, so that column must hold a value or the extension method
            ' throws.
            _clientID = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTID)
            _inclSpouse_IsYes = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.INCLSPOUSE_ISYES)
            _taxYear = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.TAXYEAR)
            _taxReturnTypeID = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.TAXRETURNTYPEID)
            _workflowTypeID = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.WORKFLOWTYPEID)
            _clientRef = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTREF)
            _clientName = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTNAME)
            _clientSortName = _taxReturn_DataSubmissionReportCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTSORTNAME)

            ' In full mode the question sets, question screens and files are loaded up front. The
            ' first two results are only checked for success, so a failed load stops construction
            ' before any page is produced.
            If Not isConsentOnly Then
                Dim taxReturn_QuestionSetCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, taxReturnID, False, True, Nothing, Nothing)
                If Not taxReturn_QuestionSetCacheItem.Success Then Throw New Structures.CacheItemException(taxReturn_QuestionSetCacheItem, False, False)

                Dim taxReturn_QuestionScreenCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, taxReturnID, Nothing, Nothing)
                If Not taxReturn_QuestionScreenCacheItem.Success Then Throw New Structures.CacheItemException(taxReturn_QuestionScreenCacheItem, False, False)

                ' Kept in a field because GenerateReport later checks whether it returned any rows
                ' before adding the files section.
                _taxReturnFileCacheItem = Helpers.RENNONOR.DataLayer.TaxReturnFile.Get(Nothing, taxReturnID, Nothing, Nothing)
                If Not _taxReturnFileCacheItem.Success Then Throw New Structures.CacheItemException(_taxReturnFileCacheItem, False, False)
            End If

            ' Consent-only reports are titled "Consent Summary" and all others "Data Submission
            ' Report". The title appears in both the header and the file name.
            _reportTitle = If(_isConsentOnly, "Consent Summary", "Data Submission Report")
            DocumentFileName = $"{_clientSortName} - {_reportTitle} {_taxYear}"
        End Sub

        ''' <summary>
        ''' Each call replaces the report object in the shared field, and every section builder adds
        ''' to that field. The order of the calls below is the order in which sections appear.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait)

            ' Header and footer are registered before any body content, and the cover page follows
            ' in both modes.
            HeaderFooterSection()
            CoverPageSection()

            ' Full mode emits every topic in turn. Each topic block starts with group or section
            ' headings, continues with its question and grid builders, and ends with a vertical
            ' spacer that separates it from the next block.
            If Not _isConsentOnly Then
                ' Some group and section heading builders query question sets themselves and add
                ' nothing when the result is empty, so a block can appear without its heading.
                TaxYearCountryGroupSection()

                TaxYearCountrySection()

                TaxReturn_Start()

                _report.AddVerticalSpacerSection()

                PersonalInformationGroupSection()
                PersonalDetailsSection()
                TaxReturn_Client()
                TaxReturn_Nationality()
                TaxReturn_MaritalStatus()
                TaxReturn_IPPIN()

                TaxReturn_ResidentialAddress()
                TaxReturn_CorrespondenceAddress()

                TaxReturn_BankAccount()

                _report.AddVerticalSpacerSection()

                StateFilingsSection()
                TaxReturn_StateFiling()
                TaxReturn_StateFilingGrid()
                TaxReturn_StateFilingIdentity()

                _report.AddVerticalSpacerSection()

                DependentsSection()
                TaxReturn_Dependent()
                TaxReturn_DependentGrid()
                TaxReturn_AdvanceChildTaxCredit()
                TaxReturn_AdvanceChildTaxCreditGrid()

                _report.AddVerticalSpacerSection()

                HealthCoverageSection()
                TaxReturn_Health()

                _report.AddVerticalSpacerSection()

                IncomeGroupSection()

                EmploymentSection()
                TaxReturn_USEmploymentIncome()
                TaxReturn_USEmploymentStockOptionGrid()
                TaxReturn_NonUSEmployment()
                TaxReturn_NonUSEmploymentGrid()
                TaxReturn_NonUSEmploymentIncomeGrid()
                TaxReturn_NonUSEmploymentStockOptionGrid()

                _report.AddVerticalSpacerSection()

                SelfEmploymentSection()
                TaxReturn_USSelfEmployment()
                TaxReturn_USSelfEmploymentGrid()
                TaxReturn_USSelfEmploymentExpenseGrid()
                TaxReturn_USSelfEmploymentVehicleGrid()
                TaxReturn_NonUSSelfEmployment()
                TaxReturn_NonUSSelfEmploymentGrid()
                TaxReturn_NonUSSelfEmploymentExpenseGrid()
                TaxReturn_NonUSSelfEmploymentVehicleGrid()

                _report.AddVerticalSpacerSection()

                InvestmentIncomeSection()
                TaxReturn_USInterest()
                TaxReturn_USInterestGrid()
                TaxReturn_NonUSInterest()
                TaxReturn_NonUSInterestGrid()
                TaxReturn_USDividend()
                TaxReturn_USDividendGrid()
                TaxReturn_NonUSDividend()
                TaxReturn_NonUSDividendGrid()
                TaxReturn_VirtualCurrency()
                TaxReturn_USCapitalGainNonProperty()
                TaxReturn_NonUSCapitalGainNonProperty()
                TaxReturn_NonUSCapitalGainNonPropertyGrid()
                TaxReturn_CapitalGainProperty()
                TaxReturn_CapitalGainPropertyGrid()
                TaxReturn_CapitalGainPropertyRentalPeriod()
                TaxReturn_CapitalGainPropertyImprovementGrid()

                _report.AddVerticalSpacerSection()

                RentalIncomeSection()
                TaxReturn_PropertyIncome()
                TaxReturn_PropertyIncomeGrid()
                TaxReturn_PropertyExpenseGrid()
                TaxReturn_PropertyImprovementGrid()

                _report.AddVerticalSpacerSection()

                OtherIncomeSection()
                TaxReturn_USRetirement()
                TaxReturn_USPartnership()
                TaxReturn_USUnemploymentBenefit()
                TaxReturn_USGovtPayment()
                TaxReturn_NonUSUnemploymentBenefit()
                TaxReturn_NonUSUnemploymentBenefitGrid()
                TaxReturn_AlimonyReceived()
                TaxReturn_AlimonyReceivedGrid()
                TaxReturn_HSADistribution()

                _report.AddVerticalSpacerSection()

                AdjustmentsDeductionsGroupSection()

                AdjustmentsSection()
                TaxReturn_AlimonyPaid()
                TaxReturn_AlimonyPaidGrid()
                TaxReturn_HSAContribution()
                TaxReturn_QualifiedHealthPlan()
                TaxReturn_IRAAccount()
                TaxReturn_IRAAccountGrid()
                TaxReturn_USStudentLoan()

                _report.AddVerticalSpacerSection()

                DeductionsSection()
                TaxReturn_Expenses()
                TaxReturn_NonUSExpenseGrid()
                TaxReturn_USExpenseGrid()
                TaxReturn_USCharityContributionGrid()

                _report.AddVerticalSpacerSection()

                ForeignEarnedIncomeHousingExclusionGroupSection()

                FEIEHousingSection()
                TaxReturn_FEIE()
                TaxReturn_BFR()
                TaxReturn_DateLeftUS()
                TaxReturn_HomeHistory()
                TaxReturn_USTravel()
                TaxReturn_USTravelGrid()
                TaxReturn_Household()
                TaxReturn_HouseholdGrid()
                TaxReturn_FEIEExpense()
                TaxReturn_FEIEExpenseGrid()

                _report.AddVerticalSpacerSection()

                ForeignTaxCreditGroupSection()

                ForeignTaxCreditSection()
                TaxReturn_NonUSTaxPaid()
                TaxReturn_NonUSTaxPaidGrid()

                _report.AddVerticalSpacerSection()

                OtherTaxCreditsAndPaymentsGroupSection()

                OtherTaxCreditsSection()
                TaxReturn_USTaxPaid()
                TaxReturn_IRSTaxPaidGrid()
                TaxReturn_USStateTaxPaidGrid()
                TaxReturn_DependentExpense()
                TaxReturn_DependentProviderGrid()
                TaxReturn_DependentExpenseGrid()
                TaxReturn_EducationExpense()
                TaxReturn_USProperty()
                TaxReturn_IRSStimulusPayment()

                _report.AddVerticalSpacerSection()

                OwnershipInterestGroupSection()

                CompanyOwnershipSection()
                TaxReturn_NonUSPartnership()
                TaxReturn_NonUSCompany()
                TaxReturn_NonUSCompanyGrid()

                _report.AddVerticalSpacerSection()

                TrustOwnershipSection()
                TaxReturn_NonUSTrust()

                _report.AddVerticalSpacerSection()

                GiftsSection()
                TaxReturn_Gift()
                TaxReturn_GiftFromPersonGrid()
                TaxReturn_GiftFromCorpGrid()
                TaxReturn_GiftToPersonGrid()

                _report.AddVerticalSpacerSection()

                FBARand8938GroupSection()

                ForeignBankAccountsSection()
                TaxReturn_FBARAsset()
                TaxReturn_FATCAAsset()
                TaxReturn_FBARGrid()

                _report.AddVerticalSpacerSection()

                PFICRequirementsSection()
                TaxReturn_PFIC()
                TaxReturn_PFICGrid()
                TaxReturn_PFICSaleGrid()
                TaxReturn_LifeInsurance()
                TaxReturn_ISA()
                TaxReturn_NonUSFund()
                TaxReturn_NonUSEmployerPension()
                TaxReturn_NonUSPrivatePension()
                TaxReturn_SIPP()

                _report.AddVerticalSpacerSection()

                WrapUpGroupSection()

                FinalDisclosureSection()
                TaxReturn_LastTaxFileYear()
                TaxReturn_OtherInfo()

                _report.AddVerticalSpacerSection()

                ConsentGroupSection()

                ConsentSection()
                TaxReturn_TermsConsent()
                TaxReturn_IRSConsent1()
                TaxReturn_IRSConsent2()

                _report.AddVerticalSpacerSection()

                ' The file cache item is always loaded in this mode, so it is not Nothing here.
                ' The section is skipped only when that load returned no rows.
                If Not _taxReturnFileCacheItem.IsEmpty Then TaxReturn_FilesSection()

            Else
                ' Consent-only mode emits just the three consent parts after the cover page,
                ' without the group and section headings used in full mode.
                TaxReturn_TermsConsent()
                TaxReturn_IRSConsent1()
                TaxReturn_IRSConsent2()
            End If


            Return _report
        End Function

#End Region

#Region " Groups & Head & Footer "

        ''' <summary>
        ''' The header carries the report title and workflow type. The footer reads "&lt;ref&gt; -
        ''' &lt;tax year&gt;", or only the tax year when the client reference is Nothing; with ref
        ''' "ABC" the footer starts "ABC - ".
        ''' </summary>
        Private Sub HeaderFooterSection()

            _report.AddHeaderSection(CustomCommon.StandardHeader(_reportTitle, _workflowTypeID, Nothing))
            _report.AddFooterSection(Common.GenericFooter($"{If(_clientRef Is Nothing, "", _clientRef & " - ")}{_taxYear}"))

        End Sub

        ''' <summary>
        ''' Starts with a tall spacer before the client details. Its third argument is False, unlike
        ''' the spacers between topic blocks.
        ''' </summary>
        Private Sub CoverPageSection()
            _report.AddVerticalSpacerSection(, 300, False)

            ' The list is bound to the same single-row summary table loaded in the constructor.
            ' Each AddItem names a column of that table, and its value comes from that row.
            Dim coverPageSection As New ListSection(_report.PageType, _taxReturn_DataSubmissionReportCacheItem.Data, , 20)

            ' This first column receives no items, so it only takes up horizontal space before the
            ' labelled column.
            coverPageSection.NewColumn(, 120, 0, 30)
            Dim coverPageColumn = coverPageSection.NewColumn(140, , 0, 30)

            coverPageColumn.AddItem("Client Name:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTNAME)
            coverPageColumn.AddItem("Client Ref:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CLIENTREF)
            coverPageColumn.AddItem("Client Phone Number:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.PHONENOTEXT)
            coverPageColumn.AddItem("Client Email Address:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.EMAILADDRESS)
            coverPageColumn.AddItem("Tax Year:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.TAXYEAR)
            ' Submission time and version are shown only in full mode. The format prints a
            ' two-digit day, abbreviated month, four-digit year and 24-hour time.
            If Not _isConsentOnly Then coverPageColumn.AddItem("TDO Submitted:", DAL.Silos.TaxReturn_DataSubmissionReport.Fields.CONFIRMEDDATETIME, format:="{0:dd MMM yyyy HH:mm}")
            If Not _isConsentOnly Then coverPageColumn.AddItem("TDO Version:", TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReport.Fields.TAXRETURNTYPEFULLNAME)

            _report.AddSection(coverPageSection, SpacerType.OneSpace)
        End Sub

        ''' <summary>
        ''' Re-queries the question sets with a fifth argument of 10. A failed query throws, and an
        ''' empty result skips the heading entirely.
        ''' </summary>
        Private Sub TaxYearCountryGroupSection()

            Dim taxReturn_QuestionSetCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 10, Nothing)
            If Not taxReturn_QuestionSetCacheItem.Success Then Throw New Structures.CacheItemException(taxReturn_QuestionSetCacheItem, False, False)
            If taxReturn_QuestionSetCacheItem.IsEmpty Then Exit Sub

            ' A centred group heading bordered on the top, left and right, followed by a two-line
            ' spacer.
            _report.AddTextSection("Tax Year & Country", 1000, AlignmentH.Centre, AbstractBorderType.TopLeftRight, True, False, 30, Nothing, Nothing, False, True, True, 0, Nothing, SpacerType.TwoSpace)

        End Sub

        ''' <summary>
        ''' Same pattern as the group heading, but filtered by a first argument of 71. The heading
        ''' appears only when that query returns rows.
        ''' </summary>
        Private Sub TaxYearCountrySection()

            Dim taxReturn_QuestionSetCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(71, _taxReturnID, False, True, Nothing, Nothing)
            If Not taxReturn_QuestionSetCacheItem.Success Then Throw New Structures.CacheItemException(taxReturn_QuestionSetCacheItem, False, False)
            If taxReturn_QuestionSetCacheItem.IsEmpty Then Exit Sub

            ' The bookmark and the heading use the same caption. They are added together, so
            ' either both appear or neither does.
            _report.AddBookmarkSection("Tax Year & Country")
            _report.AddTextSection("Tax Year & Country", Nothing, AlignmentH.Left, AbstractBorderType.TopLeftRight, True, False, 13, Drawing.Color.Black, Drawing.Color.DarkGray, False, False, False, 0, Nothing, SpacerType.TwoSpace)

        End Sub

#End Region


    End Class

End Namespace
