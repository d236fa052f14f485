Namespace TeamHoliday.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Holiday editor main tab key; the list screen has its own module.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
