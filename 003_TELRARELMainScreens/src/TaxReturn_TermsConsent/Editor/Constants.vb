Namespace TaxReturn_TermsConsent.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key only; the module declares no button keys.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
