Namespace TaxReturn_NonUSFund.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Each screen namespace holds its own module, so TAB_MAIN never clashes.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
