Namespace TaxReturn_USCapitalGainNonProperty.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; the value is the same "Main" used elsewhere.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
