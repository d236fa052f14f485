' Defines keys for an editor with three grids, FromCorp, FromPerson and ToPerson, each with one
' add button key and one edit button key. Each edit key's name and value start with the matching
' grid constant's name, and each button value equals its own name, while the grid values use mixed
' case such as "TaxGift_FromCorpGrid".
Namespace TaxReturn_Gift.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAXGIFT_FROMCORPGRID As String = "TaxGift_FromCorpGrid"
    Public Const TAXGIFT_FROMPERSONGRID As String = "TaxGift_FromPersonGrid"
    Public Const TAXGIFT_TOPERSONGRID As String = "TaxGift_ToPersonGrid"

    Public Const MAIN_ADDTAXGIFT_FROMCORPBUTTON As String = "MAIN_ADDTAXGIFT_FROMCORPBUTTON"
    Public Const MAIN_ADDTAXGIFT_FROMPERSONBUTTON As String = "MAIN_ADDTAXGIFT_FROMPERSONBUTTON"
    Public Const MAIN_ADDTAXGIFT_TOPERSONBUTTON As String = "MAIN_ADDTAXGIFT_TOPERSONBUTTON"
    Public Const TAXGIFT_FROMCORPGRID_EDITTAXGIFT_FROMCORPBUTTON As String = "TAXGIFT_FROMCORPGRID_EDITTAXGIFT_FROMCORPBUTTON"
    Public Const TAXGIFT_FROMPERSONGRID_EDITTAXGIFT_FROMPERSONBUTTON As String = "TAXGIFT_FROMPERSONGRID_EDITTAXGIFT_FROMPERSONBUTTON"
    Public Const TAXGIFT_TOPERSONGRID_EDITTAXGIFT_TOPERSONBUTTON As String = "TAXGIFT_TOPERSONGRID_EDITTAXGIFT_TOPERSONBUTTON"
End Module
End Namespace
