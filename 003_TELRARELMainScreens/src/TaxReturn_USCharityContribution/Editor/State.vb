Namespace TaxReturn_USCharityContribution.Editor
''' <summary>
''' A read-only set of four flags that is fixed when constructed. A default State has every flag
''' False.
''' </summary>
Public Structure State

  ''' <summary>
  ''' Arguments map one to one, by position, onto the backing fields. There is no check or
  ''' combination between them, and this is the only code that assigns those fields.
  ''' </summary>
  Public Sub New(HasNoTaxCharityContribution As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
    _HasNoTaxCharityContribution = HasNoTaxCharityContribution
    _IsNotValidNationality = IsNotValidNationality
    _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    _VersionNoEquals1 = VersionNoEquals1
  End Sub

  ''' <summary>
  ''' Each flag is kept in a private field and read through a property of the same name that has no
  ''' setter. A caller can change a flag only by building a new State.
  ''' </summary>
  Private _HasNoTaxCharityContribution As Boolean
  Public ReadOnly Property HasNoTaxCharityContribution As Boolean
    Get
      Return _HasNoTaxCharityContribution
    End Get
  End Property

  Private _IsNotValidNationality As Boolean
  Public ReadOnly Property IsNotValidNationality As Boolean
    Get
      Return _IsNotValidNationality
    End Get
  End Property

  Private _TaxReturnStatusID_IsFinal As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Get
      Return _TaxReturnStatusID_IsFinal
    End Get
  End Property

  ''' <summary>
  ''' This flag holds whatever Boolean the caller passed. The structure never reads or compares a
  ''' version number itself.
  ''' </summary>
  Private _VersionNoEquals1 As Boolean
  Public ReadOnly Property VersionNoEquals1 As Boolean
    Get
      Return _VersionNoEquals1
    End Get
  End Property
End Structure
End Namespace
