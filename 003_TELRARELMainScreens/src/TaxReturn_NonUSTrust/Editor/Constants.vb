Namespace TaxReturn_NonUSTrust.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only the main tab key; this module has no grid or button keys.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
