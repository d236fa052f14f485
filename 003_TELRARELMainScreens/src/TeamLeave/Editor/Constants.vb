Namespace TeamLeave.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Leave editor main tab key; approval has a separate editor module.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
