' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' constant name exactly.
Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON As String = "MAIN_ADDTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON"
    Public Const GRID_EDITTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON As String = "GRID_EDITTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON"
End Module
End Namespace
