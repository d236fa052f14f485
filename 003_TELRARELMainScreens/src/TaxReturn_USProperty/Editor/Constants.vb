Namespace TaxReturn_USProperty.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; there is no grid, so there are no grid-prefixed button keys.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
