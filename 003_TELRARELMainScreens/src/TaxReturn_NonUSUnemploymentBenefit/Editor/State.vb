Imports RalnoRo.WinForms

Namespace TaxReturn_NonUSUnemploymentBenefit.Editor
''' <summary>
''' Read-only snapshot of the screen's condition flags. Values are set only through the constructor.
''' A default instance has every flag False.
''' </summary>
Public Structure State
    ''' <summary>
    ''' Add and Edit are separate flags, and nothing here stops both from being True at once.
    ''' </summary>
    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasNoTaxUnemploymentBenefit As Boolean

    Public ReadOnly Property IsNotValidNationality As Boolean

    Public ReadOnly Property NonUSUnemploymentBenefitYNAnswerID_IsNotYes As Boolean

    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    ''' <summary>
    ''' All six flags must be passed in the declared order; besides the all-False default, this
    ''' constructor is the only way to give a State other values.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasNoTaxUnemploymentBenefit As Boolean,
                   IsNotValidNationality As Boolean,
                   NonUSUnemploymentBenefitYNAnswerID_IsNotYes As Boolean,
                   TaxReturnStatusID_IsFinal As Boolean)

        ' Each parameter has the same name as its property and hides it, so each value is written
        ' to the generated underscore backing field, since Add = Add would only assign the
        ' parameter to itself.
        _Add = Add
        _Edit = Edit
        _HasNoTaxUnemploymentBenefit = HasNoTaxUnemploymentBenefit
        _IsNotValidNationality = IsNotValidNationality
        _NonUSUnemploymentBenefitYNAnswerID_IsNotYes = NonUSUnemploymentBenefitYNAnswerID_IsNotYes
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub
End Structure
End Namespace
