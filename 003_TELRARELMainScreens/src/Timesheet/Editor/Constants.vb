Namespace Timesheet.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Timesheet editor main tab key; the list screen keys live in Timesheet.List.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
