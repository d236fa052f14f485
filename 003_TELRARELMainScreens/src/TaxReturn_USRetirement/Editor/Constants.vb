Namespace TaxReturn_USRetirement.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only key declared; its value text is shared across editors.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
