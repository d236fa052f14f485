Namespace TaxReturn_Nationality.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' Because State is a Structure, each copy is independent. Only the constructor writes the
    ''' backing fields (_Add, _Edit and so on) of these read-only properties. A State made without
    ''' arguments has every flag False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property GreenCardYNAnswerID_IsNotNo As Boolean
    Public ReadOnly Property HasNoNationalityCountry1ID As Boolean
    Public ReadOnly Property HasNoNationalityCountry2ID As Boolean
    Public ReadOnly Property IsAmericanOrGCH As Boolean
    Public ReadOnly Property IsNotProformaNationality As Boolean
    ''' <summary>
    ''' Nothing in the structure ties IsProformaNationality to IsNotProformaNationality, or Add to
    ''' Edit. Each flag holds whatever the caller passed.
    ''' </summary>
    Public ReadOnly Property IsProformaNationality As Boolean
    Public ReadOnly Property LivedUSYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property NationalityTypeID_IsAmerican As Boolean
    Public ReadOnly Property NationalityTypeID_IsNotOther As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean
    Public ReadOnly Property VisaTypeID_IsNotOther As Boolean

    ''' <summary>
    ''' All 14 parameters are Boolean and are taken by position, so two swapped arguments still
    ''' compile. Named arguments at the call site guard against that.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal GreenCardYNAnswerID_IsNotNo As Boolean, ByVal HasNoNationalityCountry1ID As Boolean, ByVal HasNoNationalityCountry2ID As Boolean, ByVal IsAmericanOrGCH As Boolean, ByVal IsNotProformaNationality As Boolean, ByVal IsProformaNationality As Boolean, ByVal LivedUSYNAnswerID_IsNotYes As Boolean, ByVal NationalityTypeID_IsAmerican As Boolean, ByVal NationalityTypeID_IsNotOther As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean, ByVal VisaTypeID_IsNotOther As Boolean)
      _Add = Add
      _Edit = Edit
      _GreenCardYNAnswerID_IsNotNo = GreenCardYNAnswerID_IsNotNo
      _HasNoNationalityCountry1ID = HasNoNationalityCountry1ID
      _HasNoNationalityCountry2ID = HasNoNationalityCountry2ID
      _IsAmericanOrGCH = IsAmericanOrGCH
      _IsNotProformaNationality = IsNotProformaNationality
      _IsProformaNationality = IsProformaNationality
      _LivedUSYNAnswerID_IsNotYes = LivedUSYNAnswerID_IsNotYes
      _NationalityTypeID_IsAmerican = NationalityTypeID_IsAmerican
      _NationalityTypeID_IsNotOther = NationalityTypeID_IsNotOther
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      _VersionNoEquals1 = VersionNoEquals1
      _VisaTypeID_IsNotOther = VisaTypeID_IsNotOther
    End Sub

  End Structure

End Namespace
