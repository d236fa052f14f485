Namespace TaxReturn_VirtualCurrency.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; its value text is identical to every other editor's TAB_MAIN.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
