' Holds an immutable set of boolean flags describing the record's mode, answers, status and tax
' year, for use by the screen's state logic. Every property is read-only and is set only by the
' constructor.
Namespace TaxReturn_IRSStimulusPayment.Editor
''' <summary>
''' As a Structure it is copied by value, and New State() with no arguments leaves every flag False.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoIRSStimulusPayment As Boolean
    Public ReadOnly Property IRSStimulus2ndPaymentYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IRSStimulus3rdPaymentYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IRSStimulusPaymentYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property TaxYearEquals2020 As Boolean
    Public ReadOnly Property TaxYearEquals2021 As Boolean

    ''' <summary>
    ''' The arguments are positional booleans in the same order as the properties, so swapping two
    ''' of them still compiles and silently sets the wrong flags.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoIRSStimulusPayment As Boolean, IRSStimulus2ndPaymentYNAnswerID_IsNotYes As Boolean, IRSStimulus3rdPaymentYNAnswerID_IsNotYes As Boolean, IRSStimulusPaymentYNAnswerID_IsNotYes As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, TaxYearEquals2020 As Boolean, TaxYearEquals2021 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoIRSStimulusPayment = HasNoIRSStimulusPayment
        Me.IRSStimulus2ndPaymentYNAnswerID_IsNotYes = IRSStimulus2ndPaymentYNAnswerID_IsNotYes
        Me.IRSStimulus3rdPaymentYNAnswerID_IsNotYes = IRSStimulus3rdPaymentYNAnswerID_IsNotYes
        Me.IRSStimulusPaymentYNAnswerID_IsNotYes = IRSStimulusPaymentYNAnswerID_IsNotYes
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.TaxYearEquals2020 = TaxYearEquals2020
        Me.TaxYearEquals2021 = TaxYearEquals2021
    End Sub
End Structure
End Namespace
