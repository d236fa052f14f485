Namespace TaxReturn_Start.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key, usable without qualification anywhere in this namespace.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
