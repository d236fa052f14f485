' Builds the controls for a keyword editor screen. It creates header labels, a close button, and,
' for each keyword or HTML snippet value, one caption label paired with one text box. All of the
' work happens in the constructor, which creates every control once and sets its name, height,
' caption and permission settings. After that the class only exposes the controls through
' auto-properties, for a form to lay out and use. Nothing in this class reads or fills the text
' boxes' values, and the user-info header label is the one control left for other code to assign.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace DBCaptionKeyword.Editor

    ''' <summary>
    ''' Each text box and its caption label are a pair of auto-properties with the same stem, and
    ''' the label adds a _Label suffix. The pairs are declared, and created in the constructor, in
    ''' case-insensitive alphabetical order of that stem after the two Html entries, so a new
    ''' keyword belongs at its sorted position in both places. Only the three header labels are
    ''' mapped to IFields; every other member is reachable only through the Fields type itself.
    ''' </summary>
    Public Class Fields : Implements IFields

#Region "Private Class Variables"


        ''' <summary>
        ''' Assigned only in the constructor, and ReadOnly prevents any later reassignment, so each
        ''' Fields instance stays tied to the configuration it was created with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


#End Region

#Region "Common Properties"

        ''' <summary>
        ''' Created in the constructor with a 14-point font, white text and the fixed caption
        ''' Keywords. Both header labels pass False for the two GetFont flags, so they differ only
        ''' in size, color and caption.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label _
            Implements IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Gets a 12-point yellow style but no caption, so its text stays at the Label default
        ''' until other code sets it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label _
            Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never assigns this label, so it is Nothing on a fresh instance. Code
        ''' that reads it through IFields must allow for that or set it first.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label _
            Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable, so a consumer can clear it. The initializer runs during construction before
        ''' the constructor body's own statements, so every new instance starts with this value.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5368

        ''' <summary>
        ''' Not part of IFields. The constructor gives it the control Name CancelButton, which
        ''' differs from this property's name, so anything that finds it by control name has to use
        ''' that string. It is 29 high, taller than the 23-high text boxes, and its caption uses the
        ''' Windows ampersand access-key convention.
        ''' </summary>
        Public Property MainCancelButton As Button

#End Region

#Region "telrarel_dbCaptionKeyword Properties"


        ''' <summary>
        ''' In every pair below, the label receives only the security group. The text box also
        ''' receives a Deny design permission, so the two halves of a pair are deliberately not
        ''' configured alike.
        ''' </summary>
        Public Property Html_BoldTextBox_Label As Label
        ''' <summary>
        ''' Stays single-line, unlike its bullet-point sibling, which is the only multi-line box in
        ''' the class.
        ''' </summary>
        Public Property Html_BoldTextBox As NonMaskedTextBox

        Public Property Html_BulletPointTextBox_Label As Label
        ''' <summary>
        ''' Created with IsMultiLine set, but it keeps the same height of 23 as every single-line
        ''' box.
        ''' </summary>
        Public Property Html_BulletPointTextBox As NonMaskedTextBox

        Public Property Keyword_CompanyNameTextBox_Label As Label
        Public Property Keyword_CompanyNameTextBox As NonMaskedTextBox

        Public Property Keyword_CompanyWebAddressTextBox_Label As Label
        Public Property Keyword_CompanyWebAddressTextBox As NonMaskedTextBox

        Public Property Keyword_ContactLinkTextBox_Label As Label
        Public Property Keyword_ContactLinkTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The single, double and triple new-line keywords each get their own box with identical
        ''' settings, so they differ only in the value entered and in their captions.
        ''' </summary>
        Public Property Keyword_DoubleNewLineTextBox_Label As Label
        Public Property Keyword_DoubleNewLineTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Threshold and deduction values use the same NonMaskedTextBox as the text keywords, and
        ''' nothing in this class limits them to digits or parses them into numbers.
        ''' </summary>
        Public Property Keyword_FEIEEarningsThresholdTextBox_Label As Label
        Public Property Keyword_FEIEEarningsThresholdTextBox As NonMaskedTextBox

        Public Property Keyword_ForeignAssetThresholdTextBox_Label As Label
        Public Property Keyword_ForeignAssetThresholdTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The caption does not repeat the property name, because its label reads Earning Level If
        ''' In FTE USD. When tracing this field, search by property name rather than by on-screen
        ''' text.
        ''' </summary>
        Public Property Keyword_FTEEarningsThresholdTextBox_Label As Label
        Public Property Keyword_FTEEarningsThresholdTextBox As NonMaskedTextBox

        Public Property Keyword_GivenGiftThresholdTextBox_Label As Label
        Public Property Keyword_GivenGiftThresholdTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The three standard-deduction boxes (head of household, married filing jointly, single or
        ''' married filing separately) have identical control settings, and only their captions tell
        ''' them apart on screen.
        ''' </summary>
        Public Property Keyword_HeadOfHouseholdDeductionTextBox_Label As Label
        Public Property Keyword_HeadOfHouseholdDeductionTextBox As NonMaskedTextBox

        Public Property Keyword_MarriedFilingJointlyDeductionTextBox_Label As Label
        Public Property Keyword_MarriedFilingJointlyDeductionTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The three maximum-age boxes (child tax credit, head of household, and head of household
        ''' in FTE) are separate keywords. Sorting places the child tax credit one first and splits
        ''' them around the dependent count.
        ''' </summary>
        Public Property Keyword_MaxChildTaxCreditDependentAgeTextBox_Label As Label
        Public Property Keyword_MaxChildTaxCreditDependentAgeTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The label calls this a flag count. Together with the property count box it forms the two
        ''' Max...Count keywords.
        ''' </summary>
        Public Property Keyword_MaxDependentCountTextBox_Label As Label
        Public Property Keyword_MaxDependentCountTextBox As NonMaskedTextBox

        Public Property Keyword_MaxHeadOfHouseholdDependentAgeTextBox_Label As Label
        Public Property Keyword_MaxHeadOfHouseholdDependentAgeTextBox As NonMaskedTextBox

        Public Property Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox_Label As Label
        Public Property Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox As NonMaskedTextBox

        Public Property Keyword_MaxPropertyCountTextBox_Label As Label
        Public Property Keyword_MaxPropertyCountTextBox As NonMaskedTextBox

        Public Property Keyword_ReceivedCorporateGiftThresholdTextBox_Label As Label
        Public Property Keyword_ReceivedCorporateGiftThresholdTextBox As NonMaskedTextBox

        Public Property Keyword_ReceivedGiftThresholdTextBox_Label As Label
        Public Property Keyword_ReceivedGiftThresholdTextBox As NonMaskedTextBox

        Public Property Keyword_SingleNewLineTextBox_Label As Label
        Public Property Keyword_SingleNewLineTextBox As NonMaskedTextBox

        Public Property Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox_Label As Label
        Public Property Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The four specified-foreign-financial-asset boxes form a two-by-two set: a during-year
        ''' and an end-of-year value, each in a plain and an MFJ variant. This property is the
        ''' end-of-year MFJ one, and its name omits Threshold, unlike its three siblings.
        ''' </summary>
        Public Property Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox_Label As Label
        Public Property Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox As NonMaskedTextBox

        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdTextBox_Label As Label
        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdTextBox As NonMaskedTextBox

        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox_Label As Label
        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox As NonMaskedTextBox

        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox_Label As Label
        Public Property Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox As NonMaskedTextBox

        ''' <summary>
        ''' The property is named for the tax year, but its label reads Current TDO Submission Year,
        ''' so the on-screen wording and the property name differ.
        ''' </summary>
        Public Property Keyword_TaxYearTextBox_Label As Label
        Public Property Keyword_TaxYearTextBox As NonMaskedTextBox

        Public Property Keyword_TripleNewLineTextBox_Label As Label
        Public Property Keyword_TripleNewLineTextBox As NonMaskedTextBox

        ''' <summary>
        ''' One keyword backs a caption that lists both wordings, You and You or your spouse.
        ''' </summary>
        Public Property Keyword_YouTextBox_Label As Label
        Public Property Keyword_YouTextBox As NonMaskedTextBox


#End Region

#Region "Sub New"

        ''' <summary>
        ''' Must run before any property is used, because it creates every control except
        ''' HeaderPanelUserInfoLabel. Each call builds fresh instances, so two Fields objects never
        ''' share a control. The order is header labels, close button, then the keyword pairs in
        ''' declaration order, and within each pair the text box is created and given its
        ''' permissions before its label.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' A ReadOnly field can only be assigned in a constructor or an initializer, so this is
            ' the single place the configuration is captured.
            _cfg = configuration

            ' ========== Properties Needed For Each Form ========== '

            '*** Initialize basic form fields
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Keywords"
            }

            ' Uses the same GetFont flags as the title but at 12 points and in yellow. Caption is
            ' left unset here.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }


            '*** Initialize basic form fields
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }


            ' ========== telrarel_dbCaptionKeyword Properties and Controls ========== '


            Html_BoldTextBox = New NonMaskedTextBox() With {
                .Name = "Html_BoldTextBox",
                .Height = 23
            }

            ' The group string is typed out by hand for every text box and label in this
            ' constructor. All occurrences must match exactly, so renaming the group means
            ' changing each one.
            Html_BoldTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            ' Deny is applied to the text box only. The matching label gets no
            ' DesignPermissionType, so the label type's default stays in effect for it.
            Html_BoldTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            ' Every caption in this class ends with a colon, and the label is created right after
            ' its box so that the pair's setup stays together.
            Html_BoldTextBox_Label = New Label() With {.Caption = "Bold Text:"}
            Html_BoldTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The only difference from the bold-text block is IsMultiLine. The name, height, group
            ' and Deny permission follow the same pattern.
            Html_BulletPointTextBox = New NonMaskedTextBox() With {
                .Name = "Html_BulletPointTextBox",
                .Height = 23,
                .IsMultiLine = True
            }

            ' Same group and permission as the single-line boxes, so being multi-line does not
            ' change how the box is secured.
            Html_BulletPointTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Html_BulletPointTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Html_BulletPointTextBox_Label = New Label() With {.Caption = "Bullet Points:"}
            Html_BulletPointTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"


            ' Every Keyword_ block from here on repeats four steps: create the box with a Name
            ' equal to its property name and a Height of 23, set its security group, deny design
            ' permission, then create the label and give it the same group. Keeping Name and
            ' property name identical preserves a pattern that every block in this constructor
            ' follows.
            Keyword_CompanyNameTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_CompanyNameTextBox",
                .Height = 23
            }

            Keyword_CompanyNameTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_CompanyNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_CompanyNameTextBox_Label = New Label() With {.Caption = "Company Name:"}
            Keyword_CompanyNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The web address and contact link are plain text boxes like the others, and no URL
            ' format is set or checked on them here.
            Keyword_CompanyWebAddressTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_CompanyWebAddressTextBox",
                .Height = 23
            }

            Keyword_CompanyWebAddressTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_CompanyWebAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_CompanyWebAddressTextBox_Label = New Label() With {.Caption = "Company Web Address:"}
            Keyword_CompanyWebAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            Keyword_ContactLinkTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_ContactLinkTextBox",
                .Height = 23
            }

            Keyword_ContactLinkTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_ContactLinkTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_ContactLinkTextBox_Label = New Label() With {.Caption = "Contact Link:"}
            Keyword_ContactLinkTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"


            ' Sits between the contact-link and FEIE blocks only because of the alphabetical
            ' ordering, not because it is grouped with the other new-line keywords.
            Keyword_DoubleNewLineTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_DoubleNewLineTextBox",
                .Height = 23
            }

            Keyword_DoubleNewLineTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_DoubleNewLineTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_DoubleNewLineTextBox_Label = New Label() With {.Caption = "Double New Line:"}
            Keyword_DoubleNewLineTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The value is held as text like every other keyword. The USD in the caption is only a
            ' label, and no currency formatting is applied to the box.
            Keyword_FEIEEarningsThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_FEIEEarningsThresholdTextBox",
                .Height = 23
            }

            Keyword_FEIEEarningsThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_FEIEEarningsThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_FEIEEarningsThresholdTextBox_Label = New Label() With {.Caption = "FEIE Earnings Threshold USD:"}
            Keyword_FEIEEarningsThresholdTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' Separate from the four specified-foreign-financial-asset boxes further down, and
            ' configured identically to them apart from its name and caption.
            Keyword_ForeignAssetThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_ForeignAssetThresholdTextBox",
                .Height = 23
            }

            Keyword_ForeignAssetThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_ForeignAssetThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_ForeignAssetThresholdTextBox_Label = New Label() With {.Caption = "Foreign Asset Threshold USD:"}
            Keyword_ForeignAssetThresholdTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' Sorts after ForeignAsset when case is ignored, which is why it comes after the
            ' foreign asset block and not straight after FEIE.
            Keyword_FTEEarningsThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_FTEEarningsThresholdTextBox",
                .Height = 23
            }

            Keyword_FTEEarningsThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_FTEEarningsThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_FTEEarningsThresholdTextBox_Label = New Label() With {.Caption = "Earning Level If In FTE USD:"}
            Keyword_FTEEarningsThresholdTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The given, received, and received-from-corporation gift thresholds are three
            ' separate boxes. The two received ones sit together later in sorted order, while this
            ' one falls under G.
            Keyword_GivenGiftThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_GivenGiftThresholdTextBox",
                .Height = 23
            }

            Keyword_GivenGiftThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_GivenGiftThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_GivenGiftThresholdTextBox_Label = New Label() With {.Caption = "Given Gift Threshold USD:"}
            Keyword_GivenGiftThresholdTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The caption is long enough that the label assignment below wraps onto a continuation
            ' line, but it is the same single assignment as the shorter ones.
            Keyword_HeadOfHouseholdDeductionTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_HeadOfHouseholdDeductionTextBox",
                .Height = 23
            }

            Keyword_HeadOfHouseholdDeductionTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_HeadOfHouseholdDeductionTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_HeadOfHouseholdDeductionTextBox_Label =
                New Label() With {.Caption = "Standard Deduction If Head of Household USD:"}
            Keyword_HeadOfHouseholdDeductionTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            Keyword_MarriedFilingJointlyDeductionTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MarriedFilingJointlyDeductionTextBox",
                .Height = 23
            }

            Keyword_MarriedFilingJointlyDeductionTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_MarriedFilingJointlyDeductionTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            ' Same continuation-line form as the head-of-household label, and the group string on
            ' the following statement is the same value used everywhere else.
            Keyword_MarriedFilingJointlyDeductionTextBox_Label =
                New Label() With {.Caption = "Standard Deduction If Married Filing Jointly USD:"}
            Keyword_MarriedFilingJointlyDeductionTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"


            ' The age keywords are stored as text like the thresholds, and no range or
            ' whole-number rule is attached to the box here.
            Keyword_MaxChildTaxCreditDependentAgeTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MaxChildTaxCreditDependentAgeTextBox",
                .Height = 23
            }

            Keyword_MaxChildTaxCreditDependentAgeTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_MaxChildTaxCreditDependentAgeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny

            Keyword_MaxChildTaxCreditDependentAgeTextBox_Label =
                New Label() With {.Caption = "Child Tax Credit Dependent Max Age:"}
            Keyword_MaxChildTaxCreditDependentAgeTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' Sorts between the child tax credit age and the head-of-household ages, so the count
            ' and age keywords are interleaved rather than grouped.
            Keyword_MaxDependentCountTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MaxDependentCountTextBox",
                .Height = 23
            }

            Keyword_MaxDependentCountTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_MaxDependentCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_MaxDependentCountTextBox_Label = New Label() With {.Caption = "Max Dependent Flag Count:"}
            Keyword_MaxDependentCountTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' This block and the FTE-age block after it differ only in name and caption. The FTE
            ' variant comes second because Age sorts before FTEAge.
            Keyword_MaxHeadOfHouseholdDependentAgeTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MaxHeadOfHouseholdDependentAgeTextBox",
                .Height = 23
            }

            Keyword_MaxHeadOfHouseholdDependentAgeTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_MaxHeadOfHouseholdDependentAgeTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_MaxHeadOfHouseholdDependentAgeTextBox_Label =
                New Label() With {.Caption = "Head Of Household Dependent Max Age:"}
            Keyword_MaxHeadOfHouseholdDependentAgeTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"


            ' The long property name makes each permission assignment wrap onto a continuation
            ' line, and the values assigned match the shorter blocks exactly.
            Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox",
                .Height = 23
            }

            Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox_Label =
                New Label() With {.Caption = "Head Of Household Dependent in FTE Max Age:"}
            Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"


            ' The second Max...Count keyword. Its caption also speaks of a flag count, like the
            ' dependent count box.
            Keyword_MaxPropertyCountTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_MaxPropertyCountTextBox",
                .Height = 23
            }

            Keyword_MaxPropertyCountTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_MaxPropertyCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_MaxPropertyCountTextBox_Label = New Label() With {.Caption = "Max Property Flag Count:"}
            Keyword_MaxPropertyCountTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The corporate variant sorts before the plain received-gift box because Corporate
            ' sorts before Gift. The two received thresholds are kept as separate keywords.
            Keyword_ReceivedCorporateGiftThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_ReceivedCorporateGiftThresholdTextBox",
                .Height = 23
            }

            Keyword_ReceivedCorporateGiftThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_ReceivedCorporateGiftThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_ReceivedCorporateGiftThresholdTextBox_Label =
                New Label() With {.Caption = "Received Gift From Corporation Threshold USD:"}
            Keyword_ReceivedCorporateGiftThresholdTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' Configured the same way as the corporate variant above. Only the name and the
            ' caption without the corporation wording differ.
            Keyword_ReceivedGiftThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_ReceivedGiftThresholdTextBox",
                .Height = 23
            }

            Keyword_ReceivedGiftThresholdTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_ReceivedGiftThresholdTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_ReceivedGiftThresholdTextBox_Label =
                New Label() With {.Caption = "Received Gift Threshold USD:"}
            Keyword_ReceivedGiftThresholdTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The single new-line keyword. It sorts under S, far from the double and triple
            ' variants under D and T.
            Keyword_SingleNewLineTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SingleNewLineTextBox",
                .Height = 23
            }

            Keyword_SingleNewLineTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_SingleNewLineTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_SingleNewLineTextBox_Label = New Label() With {.Caption = "Single New Line:"}
            Keyword_SingleNewLineTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The third standard-deduction keyword. Its caption uses lowercase if, unlike the two
            ' deduction captions above, which only changes the displayed text.
            Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox",
                .Height = 23
            }

            Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox_Label =
                New Label() With {.Caption = "Standard Deduction if Single Or Married Filing Separately USD:"}
            Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' Sorts first among the four asset boxes because End sorts before Threshold.
            Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox",
                .Height = 23
            }

            Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox_Label =
                New Label() With {.Caption = "Specified Foreign Financial Asset At End Of Year USD (MFJ):"}
            Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' The during-year, non-MFJ member of the four-box set. Its stem is a prefix of the
            ' next two, which is why it sorts before them.
            Keyword_SpecifiedForeignFinancialAssetThresholdTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SpecifiedForeignFinancialAssetThresholdTextBox",
                .Height = 23
            }

            Keyword_SpecifiedForeignFinancialAssetThresholdTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_SpecifiedForeignFinancialAssetThresholdTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_SpecifiedForeignFinancialAssetThresholdTextBox_Label =
                New Label() With {.Caption = "Specified Foreign Financial Asset Threshold During Year USD:"}
            Keyword_SpecifiedForeignFinancialAssetThresholdTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' The end-of-year, non-MFJ member. Its caption matches the EndMFJ one except for the
            ' missing (MFJ) suffix.
            Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox",
                .Height = 23
            }

            Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox_Label =
                New Label() With {.Caption = "Specified Foreign Financial Asset At End Of Year USD:"}
            Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' The during-year MFJ member, and the last of the four asset blocks. Its caption adds
            ' (MFJ) to the during-year wording.
            Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox",
                .Height = 23
            }

            Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"
            Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox.ControlPermissions.DesignPermissionType =
                PermissionType.Deny
            Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox_Label =
                New Label() With {.Caption = "Specified Foreign Financial Asset Threshold During Year USD (MFJ):"}
            Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox_Label.ControlPermissions.SecurityGroup =
                "TDO Version and Captions"

            ' Like every other keyword, the year is a free text box with a Height of 23, and no
            ' year format is applied here.
            Keyword_TaxYearTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_TaxYearTextBox",
                .Height = 23
            }

            Keyword_TaxYearTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_TaxYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny

            Keyword_TaxYearTextBox_Label = New Label() With {.Caption = "Current TDO Submission Year:"}
            Keyword_TaxYearTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            Keyword_TripleNewLineTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_TripleNewLineTextBox",
                .Height = 23
            }

            Keyword_TripleNewLineTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_TripleNewLineTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Keyword_TripleNewLineTextBox_Label = New Label() With {.Caption = "Triple New Line:"}
            Keyword_TripleNewLineTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The last pair in the sorted order. Its block follows the same four steps as every
            ' Keyword_ entry above.
            Keyword_YouTextBox = New NonMaskedTextBox() With {
                .Name = "Keyword_YouTextBox",
                .Height = 23
            }

            Keyword_YouTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
            Keyword_YouTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' The slash in the caption lists both alternative wordings for the one keyword value.
            Keyword_YouTextBox_Label = New Label() With {.Caption = "You / You or your spouse:"}
            Keyword_YouTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

        End Sub

#End Region
    End Class


End Namespace
