' Fills the keyword and HTML sample text boxes of an editor dialog during setup, then reports
' success. The first seven keywords are fixed strings. The tax-year and threshold keywords are
' built from field-name constants on the data layer's TaxReturn and TaxThreshold silos, so the
' text shown follows those constants. PostInitialise works through the Configuration given to the
' constructor.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace DBCaptionKeyword.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config

        End Sub

        ''' <summary>
        ''' Returns a CustomMethodSuccess unconditionally, so no failure is reported here except by
        ''' an exception.
        ''' </summary>
        Friend Function PostInitialise() As TELRAREL.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Each keyword is its name in braces, e.g. {SINGLENEWLINE}.
                .Keyword_SingleNewLineTextBox.Value = "{SINGLENEWLINE}"
                .Keyword_DoubleNewLineTextBox.Value = "{DOUBLENEWLINE}"
                .Keyword_TripleNewLineTextBox.Value = "{TRIPLENEWLINE}"
                .Keyword_CompanyNameTextBox.Value = "{COMPANYNAME}"
                .Keyword_CompanyWebAddressTextBox.Value = "{COMPANYWEBADDRESS}"
                .Keyword_YouTextBox.Value = "{YOU}"
                .Keyword_ContactLinkTextBox.Value = "{CONTACTLINK}"
                ' In the interpolated string, {{ and }} are escaped literal braces and the middle
                ' {…} inserts the constant. A constant whose value were ABC would yield {ABC},
                ' matching the format of the fixed keywords above.
                .Keyword_TaxYearTextBox.Value = $"{{{Common.DAL.Silos.TaxReturn.Fields.TAXYEAR}}}"
                .Keyword_FEIEEarningsThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.FEIEEARNINGSTHRESHOLD}}}"
                .Keyword_ReceivedGiftThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.RECEIVEDGIFTTHRESHOLD}}}"
                .Keyword_ReceivedCorporateGiftThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.RECEIVEDCORPORATEGIFTTHRESHOLD}}}"
                .Keyword_GivenGiftThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.GIVENGIFTTHRESHOLD}}}"
                .Keyword_FTEEarningsThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.FTEEARNINGSTHRESHOLD}}}"
                .Keyword_MaxHeadOfHouseholdDependentAgeTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTAGE}}}"
                .Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTFTEAGE}}}"
                .Keyword_MaxChildTaxCreditDependentAgeTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MAXCHILDTAXCREDITDEPENDENTAGE}}}"
                .Keyword_MaxDependentCountTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MAXDEPENDENTCOUNT}}}"
                .Keyword_MaxPropertyCountTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MAXPROPERTYCOUNT}}}"
                .Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.SINGLEORMARRIEDFILINGSEPARATELYDEDUCTION}}}"
                .Keyword_HeadOfHouseholdDeductionTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.HEADOFHOUSEHOLDDEDUCTION}}}"
                .Keyword_MarriedFilingJointlyDeductionTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.MARRIEDFILINGJOINTLYDEDUCTION}}}"
                .Keyword_ForeignAssetThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.FOREIGNASSETTHRESHOLD}}}"
                .Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDOFYEAR}}}"
                .Keyword_SpecifiedForeignFinancialAssetThresholdTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLD}}}"
                .Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDYEARMFJ}}}"
                .Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox.Value = $"{{{Common.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDMFJ}}}"
                ' The HTML samples show markup with placeholder text rather than a keyword.
                .Html_BoldTextBox.Value = "<b>Your Text</b>"
                ' vbNewLine and vbTab make the sample a four-line list with the two li lines
                ' indented by one tab, so it appears as laid-out markup rather than a single line.
                .Html_BulletPointTextBox.Value = "<ul>" & vbNewLine & vbTab & "<li>Item 1</li>" & vbNewLine & vbTab & "<li>Item 2</li>" & vbNewLine & "</ul>"

            End With

            Return New CustomMethodSuccess()
        End Function

    End Class
End Namespace
