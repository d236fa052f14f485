Namespace TaxReturn_NonUSPrivatePension.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Public Const values are compiled into callers, so rebuild them after any change.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
