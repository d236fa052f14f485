Namespace TaxStateFiling.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; this module is distinct from TaxReturn_StateFiling's grid keys.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
