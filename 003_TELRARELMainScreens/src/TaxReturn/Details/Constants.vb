' Gathers the string keys for TaxReturn.Details: five tab keys, two grid keys and thirteen button
' keys. The tab and grid values are mixed-case words, while each button value repeats its
' constant's name exactly, so a key can be searched for in either form. Because these are Const,
' each value is copied into the code that uses it when that code compiles, so changing one means
' rebuilding its users.
Namespace TaxReturn.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_FILING As String = "Filing"
    Public Const TAB_TAXRETURNCOMPLEXITY As String = "TaxReturnComplexity"
    Public Const TAB_CCHEXPORTERROR As String = "CCHExportError"
    Public Const TAB_TAXRETURN_WINSCREEN As String = "TaxReturn_WinScreen"

    Public Const TAXRETURNCOMPLEXITYGRID As String = "TaxReturnComplexityGrid"
    Public Const TAXRETURN_WINSCREENGRID As String = "TaxReturn_WinScreenGrid"

    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const CONFIRMBUTTON As String = "CONFIRMBUTTON"
    Public Const COMPLETEBUTTON As String = "COMPLETEBUTTON"
    Public Const CANCELTAXRETURNBUTTON As String = "CANCELTAXRETURNBUTTON"
    Public Const EDITTAXRETURNFILEBUTTON As String = "EDITTAXRETURNFILEBUTTON"
    Public Const VIEWCHANGELOGBUTTON As String = "VIEWCHANGELOGBUTTON"
    Public Const VIEWPROJECTBUTTON As String = "VIEWPROJECTBUTTON"
    Public Const EXPORTFRONTLOADCHECKLISTBUTTON As String = "EXPORTFRONTLOADCHECKLISTBUTTON"
    Public Const MAIN_MARKASREADYTOSENDTOCCHBUTTON As String = "MAIN_MARKASREADYTOSENDTOCCHBUTTON"
    Public Const MAIN_EDITCLIENTBUTTON As String = "MAIN_EDITCLIENTBUTTON"
    Public Const MAIN_RESETCCHEXPORTSTATUSBUTTON As String = "MAIN_RESETCCHEXPORTSTATUSBUTTON"
    ''' <summary>
    ''' The name doubles the TAXRETURNCOMPLEXITY prefix, and the value keeps that doubled form, so
    ''' any text matched against it must match the doubled form too.
    ''' </summary>
    Public Const TAXRETURNCOMPLEXITY_TAXRETURNCOMPLEXITY_REFRESHBUTTON As String = "TAXRETURNCOMPLEXITY_TAXRETURNCOMPLEXITY_REFRESHBUTTON"
    Public Const TAXRETURN_WINSCREENGRID_EDITTAXRETURN_CLIENTBUTTON As String = "TAXRETURN_WINSCREENGRID_EDITTAXRETURN_CLIENTBUTTON"

End Module
End Namespace
