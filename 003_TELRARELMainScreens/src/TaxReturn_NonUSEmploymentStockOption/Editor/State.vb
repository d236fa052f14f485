' Holds a read-only snapshot of four boolean conditions, which BusinessLogic uses to grant or deny
' access to the add button and the grid.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_NonUSEmploymentStockOption.Editor
    Public Structure State

        Public ReadOnly Property HasNoTaxEmploymentStockOption_NonUS As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VersionNoEquals1 As Boolean
        ''' <summary>
        ''' Each flag is set only here. BusinessLogic.GetState creates a new instance on every
        ''' refresh instead of updating an existing one.
        ''' </summary>
        Public Sub New(
                       HasNoTaxEmploymentStockOption_NonUS As Boolean,
                       IsNotValidNationality As Boolean,
                       TaxReturnStatusID_IsFinal As Boolean,
                       VersionNoEquals1 As Boolean
                      )
            Me.HasNoTaxEmploymentStockOption_NonUS = HasNoTaxEmploymentStockOption_NonUS
            Me.IsNotValidNationality = IsNotValidNationality
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VersionNoEquals1 = VersionNoEquals1
        End Sub
    End Structure
End Namespace
