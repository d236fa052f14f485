Namespace TemplateFile.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' This button key is prefixed MAIN_, the upper-cased main tab value.
    ''' </summary>
    Public Const MAIN_SELECTFILEBUTTON As String = "MAIN_SELECTFILEBUTTON"

End Module
End Namespace
