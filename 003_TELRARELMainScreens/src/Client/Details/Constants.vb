' Supplies keys for a details screen's Main and CCHExportError tabs and four buttons.
Namespace Client.Details

Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_CCHEXPORTERROR As String = "CCHExportError"

    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const MARKASREADYTOSENDTOCCHBUTTON As String = "MARKASREADYTOSENDTOCCHBUTTON"
    Public Const ADDPROJECTBUTTON As String = "ADDPROJECTBUTTON"
    ''' <summary>
    ''' Its MAIN_ prefix is the TAB_MAIN value in upper case, which the three buttons above do not
    ''' have.
    ''' </summary>
    Public Const MAIN_EDITTAXRETURNBUTTON As String = "MAIN_EDITTAXRETURNBUTTON"
End Module
End Namespace
