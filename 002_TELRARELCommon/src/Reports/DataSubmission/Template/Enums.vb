Namespace Reports.DataSubmission.Template

    ' The screen, question-set and caption IDs that the template parts name. The first commit gives
    ' the names only; where a name ends in its ID (ControlID.*_45702) that number is the value, the
    ' others have negative values here, which match no screen, question set or caption row, so
    ' their captions come out empty and their screens are looked up by tax return alone.

    ''' <summary>Screen-control (caption) IDs by name.</summary>
    Public Enum ControlID
        OtherInfo_OtherInfo_45702 = 45702
        TermsOfBusiness_TermsConsent_46702 = 46702
        TermsOfBusiness_TermsConsent_46719 = 46719
        TermsOfBusiness_TermsConsent_46720 = 46720
        TermsOfBusiness_TermsConsent_46721 = 46721
        TermsOfBusiness_TermsConsent_46722 = 46722
        TermsOfBusiness_TermsConsent_48669 = 48669
    End Enum

    ''' <summary>Caption IDs of the capital-gain improvement and property-income questions.</summary>
    Public Enum SubjectEnum
        Capital_Gain_5_Property = -1
        Capital_Gain_26_Improvement_Date = -2
        Capital_Gain_27_Improvement_Currency = -3
        Capital_Gain_28_Prev_Improvement_Type = -4
        Capital_Gain_28_Prev_Improvement_Amt = -5
        Capital_Gain_29_Prev_Improvement_Other = -6
        Capital_Gain_32_Composite_Adjustment_text = -7
        Capital_Gain_33_Composite_Adjustment = -8
        You_Property_Income_YN = -9
        You_Property_Income_Grid = -10
    End Enum

    ''' <summary>Caption IDs of the expense question sections.</summary>
    Public Enum ScreenControlEnum
        IsYes_Expenses_Questions_Section_NonUS_Expenses = -11
        IsYes_Expenses_Questions_Section_US_Expenses = -12
    End Enum

    ''' <summary>Caption IDs of the advance child tax credit and health insurance questions.</summary>
    Public Enum GlobalTemplate_Column
        AdvanceChildTaxCredit_Question = -13
        AdvanceChildTaxCreditList_AdvanceTaxCreditDate = -14
        AdvanceChildTaxCreditList_AdvanceTaxCreditAmount = -15
        HealthInsurance_Question = -16
        HealthInsurance_AnyTypeOfCoverage = -17
    End Enum

    ''' <summary>Question-screen IDs.</summary>
    Public Enum ScreenEnum
        Itemized_Deductions = -21
    End Enum

    ''' <summary>Question-screen IDs.</summary>
    Public Enum APScreenEnum
        Capital_Gains_Real_Property_Improvement_Grid = -22
        You_Property_Income_And_Expenses = -23
    End Enum

    ''' <summary>Question-screen IDs.</summary>
    Public Enum GlobalTemplate_QuestionScreenType
        AdvanceChildTaxCredit = -24
        AdvanceChildTaxCreditGrid = -25
        Healthy = -26
    End Enum

    ''' <summary>Question-set IDs.</summary>
    Public Enum APQSEnum
        RentalProperties = -31
    End Enum

    ''' <summary>Question-set IDs.</summary>
    Public Enum GlobalTemplate_QuestionSetType
        HealthCoverage = -32
        Employment = -33
    End Enum

End Namespace
