Namespace TeamLeaveBlackout.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Blackout editor main tab key; its list screen has a separate module.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
