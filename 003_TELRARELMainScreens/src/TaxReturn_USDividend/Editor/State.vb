Namespace TaxReturn_USDividend.Editor

  ''' <summary>
  ''' Snapshot of the screen's state flags. It is set only through the constructor, and a default
  ''' State has every flag False.
  ''' </summary>
  Public Structure State

#Region " Variables "

    ''' <summary>
    ''' Each field backs the read-only property of the same name minus the underscore. Because State
    ''' is a value type, assigning or passing it copies all nine flags, so each holder keeps its own
    ''' snapshot.
    ''' </summary>
    Private _Add As Boolean
    ''' <summary>
    ''' Add and Edit are separate flags, and nothing here keeps them exclusive, so both or neither
    ''' may be True.
    ''' </summary>
    Private _Edit As Boolean
    ''' <summary>
    ''' The negatively named flags also default to False, so a default State reads as having a US
    ''' dividend, a valid nationality and a Yes answer rather than as unknown.
    ''' </summary>
    Private _HasNoTaxDividend_US As Boolean
    Private _IsNotValidNationality As Boolean
    Private _TaxReturnStatusID_IsFinal As Boolean
    Private _USDividendForm1099AnswerTypeID_IsYesForAll As Boolean
    Private _USDividendYNAnswerID_IsNotYes As Boolean
    ''' <summary>
    ''' The two version flags are stored independently, and nothing here checks that they agree, so
    ''' the caller must pass a consistent pair.
    ''' </summary>
    Private _VersionNo_GreaterThanOrEqualTo4 As Boolean
    Private _VersionNoEquals1 As Boolean

#End Region

#Region " Properties "

    ''' <summary>
    ''' Each getter returns its field with no computation, so reading properties never changes a
    ''' State.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Public ReadOnly Property HasNoTaxDividend_US As Boolean
      Get
        Return _HasNoTaxDividend_US
      End Get
    End Property

    Public ReadOnly Property IsNotValidNationality As Boolean
      Get
        Return _IsNotValidNationality
      End Get
    End Property

    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
        Return _TaxReturnStatusID_IsFinal
      End Get
    End Property

    Public ReadOnly Property USDividendForm1099AnswerTypeID_IsYesForAll As Boolean
      Get
        Return _USDividendForm1099AnswerTypeID_IsYesForAll
      End Get
    End Property

    Public ReadOnly Property USDividendYNAnswerID_IsNotYes As Boolean
      Get
        Return _USDividendYNAnswerID_IsNotYes
      End Get
    End Property

    Public ReadOnly Property VersionNo_GreaterThanOrEqualTo4 As Boolean
      Get
        Return _VersionNo_GreaterThanOrEqualTo4
      End Get
    End Property

    Public ReadOnly Property VersionNoEquals1 As Boolean
      Get
        Return _VersionNoEquals1
      End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' All parameters are positional Booleans, so swapping two arguments still compiles but sets
    ''' the wrong flags.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxDividend_US As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal USDividendForm1099AnswerTypeID_IsYesForAll As Boolean, ByVal USDividendYNAnswerID_IsNotYes As Boolean, ByVal VersionNo_GreaterThanOrEqualTo4 As Boolean, ByVal VersionNoEquals1 As Boolean)
      ' No assignment reads another field, so the order of these nine lines does not matter.
      Me._Add = Add
      Me._Edit = Edit
      Me._HasNoTaxDividend_US = HasNoTaxDividend_US
      Me._IsNotValidNationality = IsNotValidNationality
      Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      Me._USDividendForm1099AnswerTypeID_IsYesForAll = USDividendForm1099AnswerTypeID_IsYesForAll
      Me._USDividendYNAnswerID_IsNotYes = USDividendYNAnswerID_IsNotYes
      Me._VersionNo_GreaterThanOrEqualTo4 = VersionNo_GreaterThanOrEqualTo4
      Me._VersionNoEquals1 = VersionNoEquals1
    End Sub

#End Region

  End Structure

End Namespace
