Namespace TeamLeave_Approval.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Approval editor main tab key, apart from the TeamLeave editor's module.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
