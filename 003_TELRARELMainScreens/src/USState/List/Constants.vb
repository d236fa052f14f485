Namespace USState.List

Module Constants 'Global to the Form

    ''' <summary>
    ''' Tab and grid both read "Grid"; this list defines no button keys.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

End Module
End Namespace
