' Immutable snapshot of the three Boolean conditions BusinessLogic uses to hide the add button,
' the grid and its edit button; the values are fixed when it is constructed.
#Region " Imports "

Imports RalnoRo.WinForms.Base

#End Region

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

  Public Structure State
    Public ReadOnly Property HasNoTaxCapitalGainPropertyRental As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal HasNoTaxCapitalGainPropertyRental As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
      _HasNoTaxCapitalGainPropertyRental = HasNoTaxCapitalGainPropertyRental
      _IsNotValidNationality = IsNotValidNationality
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
