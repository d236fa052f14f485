' Defines three tab, three grid and three button keys for TaxReturnType.Details, each usable
' without qualification inside that namespace.
Namespace TaxReturnType.Details
Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_TAXRETURNTYPETAXPERIOD As String = "TaxReturnTypeTaxPeriod"
    Public Const TAB_TAXRETURNTYPEINCOMETYPE As String = "TaxReturnTypeIncomeType"

    ''' <summary>
    ''' GRID holds the same "Grid" text as TAB_GRID, so the two cannot be told apart by value.
    ''' </summary>
    Public Const GRID As String = "Grid"
    ''' <summary>
    ''' The two named grid values are their tab values with "Grid" appended, e.g.
    ''' "TaxReturnTypeTaxPeriod" becomes "TaxReturnTypeTaxPeriodGrid".
    ''' </summary>
    Public Const TAXRETURNTYPETAXPERIODGRID As String = "TaxReturnTypeTaxPeriodGrid"
    Public Const TAXRETURNTYPEINCOMETYPEGRID As String = "TaxReturnTypeIncomeTypeGrid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
    Public Const GRID_EDITTAXRETURNTYPE_TAXPERIODBUTTON As String = "GRID_EDITTAXRETURNTYPE_TAXPERIODBUTTON"
    Public Const GRID_EDITTAXRETURNTYPE_INCOMETYPEBUTTON As String = "GRID_EDITTAXRETURNTYPE_INCOMETYPEBUTTON"
End Module
End Namespace
