Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace DBCaptionKeyword.Editor

  ''' <summary>
  ''' Copies values into the screen's controls and tracks whether they need reloading.
  ''' </summary>
  Public Class DataBinder

#Region "Declarations"

    '' Used by editor screen to reference form's configuration object
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    ''' <summary>
    ''' When True, the next Refresh on the configuration reloads the controls. RefreshControls sets
    ''' it back to False.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

#End Region

#Region "Constructors and Destructors"
    ''' <summary>
    ''' Used by editor screen to reference the configuration object
    ''' </summary>
    ''' <param name="configuration"></param>
    Public Sub New(ByVal configuration As Configuration)
      ' Fields and IsInitialised are read through this reference, so the Fields must exist before
      ' RefreshControls is called.
      _cfg = configuration
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Copy data from the datarow event parameter to the controls
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        '' Disables the ChangeIndex method of the AutoComplete control and sets the IsSuppressEvents flag to true.
        WFSV.IsSuppressEvents = True

        ' Fields are cleared only before the screen is initialised. After that, this method only
        ' resets the two flags. This list should hold the same keyword text boxes as
        ' ApplyInitialPermissions.
        If Not _cfg.IsInitialised Then
          ' Html_BoldTextBox = wfControl.TextBox  ' Text
          .Html_BoldTextBox.Value = Nothing
          ' Html_BulletPointTextBox = wfControl.TextBox  ' Text
          .Html_BulletPointTextBox.Value = Nothing
          ' Keyword_CompanyNameTextBox = wfControl.TextBox  ' Text
          .Keyword_CompanyNameTextBox.Value = Nothing
          ' Keyword_CompanyWebAddressTextBox = wfControl.TextBox  ' Text
          .Keyword_CompanyWebAddressTextBox.Value = Nothing
          ' Keyword_ContactLinkTextBox = wfControl.TextBox  ' Text
          .Keyword_ContactLinkTextBox.Value = Nothing
          ' Keyword_DoubleNewLineTextBox = wfControl.TextBox  ' Text
          .Keyword_DoubleNewLineTextBox.Value = Nothing
          ' Keyword_FEIEEarningsThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_FEIEEarningsThresholdTextBox.Value = Nothing
          ' Keyword_ForeignAssetThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_ForeignAssetThresholdTextBox.Value = Nothing
          ' Keyword_FTEEarningsThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_FTEEarningsThresholdTextBox.Value = Nothing
          ' Keyword_GivenGiftThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_GivenGiftThresholdTextBox.Value = Nothing
          ' Keyword_HeadOfHouseholdDeductionTextBox = wfControl.TextBox  ' Text
          .Keyword_HeadOfHouseholdDeductionTextBox.Value = Nothing
          ' Keyword_MarriedFilingJointlyDeductionTextBox = wfControl.TextBox  ' Text
          .Keyword_MarriedFilingJointlyDeductionTextBox.Value = Nothing
          ' Keyword_MaxChildTaxCreditDependentAgeTextBox = wfControl.TextBox  ' Text
          .Keyword_MaxChildTaxCreditDependentAgeTextBox.Value = Nothing
          ' Keyword_MaxDependentCountTextBox = wfControl.TextBox  ' Text
          .Keyword_MaxDependentCountTextBox.Value = Nothing
          ' Keyword_MaxHeadOfHouseholdDependentAgeTextBox = wfControl.TextBox  ' Text
          .Keyword_MaxHeadOfHouseholdDependentAgeTextBox.Value = Nothing
          ' Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox = wfControl.TextBox  ' Text
          .Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox.Value = Nothing
          ' Keyword_MaxPropertyCountTextBox = wfControl.TextBox  ' Text
          .Keyword_MaxPropertyCountTextBox.Value = Nothing
          ' Keyword_ReceivedCorporateGiftThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_ReceivedCorporateGiftThresholdTextBox.Value = Nothing
          ' Keyword_ReceivedGiftThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_ReceivedGiftThresholdTextBox.Value = Nothing
          ' Keyword_SingleNewLineTextBox = wfControl.TextBox  ' Text
          .Keyword_SingleNewLineTextBox.Value = Nothing
          ' Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox = wfControl.TextBox  ' Text
          .Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox.Value = Nothing
          ' Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox = wfControl.TextBox  ' Text
          .Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox.Value = Nothing
          ' Keyword_SpecifiedForeignFinancialAssetThresholdTextBox = wfControl.TextBox  ' Text
          .Keyword_SpecifiedForeignFinancialAssetThresholdTextBox.Value = Nothing
          ' Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox = wfControl.TextBox  ' Text
          .Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox.Value = Nothing
          ' Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox = wfControl.TextBox  ' Text
          .Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox.Value = Nothing
          ' Keyword_TaxYearTextBox = wfControl.TextBox  ' Text
          .Keyword_TaxYearTextBox.Value = Nothing
          ' Keyword_TripleNewLineTextBox = wfControl.TextBox  ' Text
          .Keyword_TripleNewLineTextBox.Value = Nothing
          ' Keyword_YouTextBox = wfControl.TextBox  ' Text
          .Keyword_YouTextBox.Value = Nothing
        End If

        ' Reset the IsSuppressEvents flag to false.
        WFSV.IsSuppressEvents = False

        ' if data has been refreshed then row cant be dirty
        Me.IsDirty = False

      End With

    End Sub


    ''' <summary>
    ''' Called from ShowScreen after the first Refresh, so a value set here replaces the cleared
    ''' Nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

#End Region

  End Class

End Namespace
