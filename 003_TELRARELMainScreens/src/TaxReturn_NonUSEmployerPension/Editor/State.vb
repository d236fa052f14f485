#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

#End Region

#Region " TaxReturn_NonUSEmployerPension.Editor "

Namespace TaxReturn_NonUSEmployerPension.Editor

	''' <summary>
	''' Holds a set of flags that are read-only once constructed. A default instance has every flag
	''' False, and each value must be supplied through the constructor.
	''' </summary>
	Public Structure State

		''' <summary>
		''' Each flag is stored exactly as passed in. The conditions their names describe are
		''' evaluated by the caller, not here.
		''' </summary>
		Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer As Boolean, NonUSEmployerPensionYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_GreaterThan1 As Boolean)
			' Each parameter shares its name with a property, so inside this constructor the bare
			' name refers to the parameter. Writing through Me._ reaches the backing field, which
			' is the only way to set a value because the properties have no setter.
			Me._Add = Add
			Me._Edit = Edit
			Me._IsNotValidNationality = IsNotValidNationality
			Me._NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer = NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer
			Me._NonUSEmployerPensionYNAnswerID_IsNotYes = NonUSEmployerPensionYNAnswerID_IsNotYes
			Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			' All seven fields are assigned here, so an instance built through this constructor
			' has no flag left at its default.
			Me._VersionNo_GreaterThan1 = VersionNo_GreaterThan1
		End Sub

		#Region " Add "
		''' <summary>
		''' Written only by the constructor. Because State is a value type, copying an instance
		''' copies all seven flags, and reassigning one variable never affects another copy.
		''' </summary>
		Private _Add As Boolean
		''' <summary>
		''' Returns the stored field unchanged; no getter in this structure computes or combines
		''' values.
		''' </summary>
		Public ReadOnly Property Add As Boolean
			Get
				Return Me._Add
			End Get
		End Property
		#End Region

		#Region " Edit "
		Private _Edit As Boolean
		Public ReadOnly Property Edit As Boolean
			Get
				Return Me._Edit
			End Get
		End Property
		#End Region

		#Region " IsNotValidNationality "
		Private _IsNotValidNationality As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
			Get
				Return Me._IsNotValidNationality
			End Get
		End Property
		#End Region

		#Region " NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer "
		''' <summary>
		''' Like the other flags, this is a plain Boolean, so the comparison its name describes is
		''' settled before construction and is never re-evaluated here.
		''' </summary>
		Private _NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer As Boolean
		Public ReadOnly Property NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer As Boolean
			Get
				Return Me._NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer
			End Get
		End Property
		#End Region

		#Region " NonUSEmployerPensionYNAnswerID_IsNotYes "
		Private _NonUSEmployerPensionYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property NonUSEmployerPensionYNAnswerID_IsNotYes As Boolean
			Get
				Return Me._NonUSEmployerPensionYNAnswerID_IsNotYes
			End Get
		End Property
		#End Region

		#Region " TaxReturnStatusID_IsFinal "
		Private _TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
			Get
				Return Me._TaxReturnStatusID_IsFinal
			End Get
		End Property
		#End Region

		#Region " VersionNo_GreaterThan1 "
		''' <summary>
		''' The last flag in both parameter and field order. Adding a flag means extending the
		''' constructor signature, so every caller that builds a State must then pass the new value.
		''' </summary>
		Private _VersionNo_GreaterThan1 As Boolean
		Public ReadOnly Property VersionNo_GreaterThan1 As Boolean
			Get
				Return Me._VersionNo_GreaterThan1
			End Get
		End Property
		#End Region

	End Structure

End Namespace

#End Region
