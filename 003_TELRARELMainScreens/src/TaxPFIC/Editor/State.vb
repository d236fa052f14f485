' Holds an immutable set of Boolean flags covering the editor mode (add or edit), whether the tax
' return is final, and how several yes/no answers stand. Each flag is a read-only property set
' once by the single constructor from the parameter of the same name. Because this is a structure,
' it is copied on assignment, so a changed situation requires building a new value.
Namespace TaxPFIC.Editor
''' <summary>
''' A default State, from New State() or an unassigned variable, has every flag False, which reads
''' as neither add nor edit.
''' </summary>
Public Structure State
   Public ReadOnly Property Add As Boolean
   ''' <summary>
   ''' Paired flags such as the IsNotNo and IsNotYes ones are separate values, not one stored
   ''' answer. The structure does not check flags against each other, so both can be True at once if
   ''' the caller passes that.
   ''' </summary>
   Public ReadOnly Property AdditionalYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property Edit As Boolean
   Public ReadOnly Property FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID As Boolean
   Public ReadOnly Property FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes As Boolean
   Public ReadOnly Property FirstYearAcquiredYNAnswerID_IsNotNo As Boolean
   Public ReadOnly Property FirstYearAcquiredYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property FirstYearTradedYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property HasNoFirstYearAcquiredYNAnswerID As Boolean
   Public ReadOnly Property InclSpouse_IsNo As Boolean
   Public ReadOnly Property MarkToMarketYNAnswerID_IsNotNo As Boolean
   Public ReadOnly Property MarkToMarketYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property QEFYNAnswerID_IsNotNo As Boolean
   Public ReadOnly Property QEFYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property SoldYNAnswerID_IsNotYes As Boolean
   Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

   ''' <summary>
   ''' All sixteen parameters are Boolean and positional, in the same alphabetical order as the
   ''' properties. Swapping two of them compiles without error and silently exchanges their meaning,
   ''' so named arguments such as Add:=True keep call sites unambiguous.
   ''' </summary>
   Public Sub New(ByVal Add As Boolean _
                  , ByVal AdditionalYNAnswerID_IsNotYes As Boolean _
                  , ByVal Edit As Boolean _
                  , ByVal FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID As Boolean _
                  , ByVal FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes As Boolean _
                  , ByVal FirstYearAcquiredYNAnswerID_IsNotNo As Boolean _
                  , ByVal FirstYearAcquiredYNAnswerID_IsNotYes As Boolean _
                  , ByVal FirstYearTradedYNAnswerID_IsNotYes As Boolean _
                  , ByVal HasNoFirstYearAcquiredYNAnswerID As Boolean _
                  , ByVal InclSpouse_IsNo As Boolean _
                  , ByVal MarkToMarketYNAnswerID_IsNotNo As Boolean _
                  , ByVal MarkToMarketYNAnswerID_IsNotYes As Boolean _
                  , ByVal QEFYNAnswerID_IsNotNo As Boolean _
                  , ByVal QEFYNAnswerID_IsNotYes As Boolean _
                  , ByVal SoldYNAnswerID_IsNotYes As Boolean _
                  , ByVal TaxReturnStatusID_IsFinal As Boolean)

      ' Read-only auto-properties can be assigned only in the constructor. Me. separates each
      ' property from the parameter of the same name, which would otherwise shadow it.
      Me.Add = Add
      Me.AdditionalYNAnswerID_IsNotYes = AdditionalYNAnswerID_IsNotYes
      Me.Edit = Edit
      Me.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID = FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID
      Me.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes = FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes
      Me.FirstYearAcquiredYNAnswerID_IsNotNo = FirstYearAcquiredYNAnswerID_IsNotNo
      Me.FirstYearAcquiredYNAnswerID_IsNotYes = FirstYearAcquiredYNAnswerID_IsNotYes
      Me.FirstYearTradedYNAnswerID_IsNotYes = FirstYearTradedYNAnswerID_IsNotYes
      Me.HasNoFirstYearAcquiredYNAnswerID = HasNoFirstYearAcquiredYNAnswerID
      Me.InclSpouse_IsNo = InclSpouse_IsNo
      Me.MarkToMarketYNAnswerID_IsNotNo = MarkToMarketYNAnswerID_IsNotNo
      Me.MarkToMarketYNAnswerID_IsNotYes = MarkToMarketYNAnswerID_IsNotYes
      Me.QEFYNAnswerID_IsNotNo = QEFYNAnswerID_IsNotNo
      Me.QEFYNAnswerID_IsNotYes = QEFYNAnswerID_IsNotYes
      Me.SoldYNAnswerID_IsNotYes = SoldYNAnswerID_IsNotYes
      Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
   End Sub
End Structure
End Namespace
