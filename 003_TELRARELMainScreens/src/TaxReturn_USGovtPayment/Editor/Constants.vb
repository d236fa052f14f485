Namespace TaxReturn_USGovtPayment.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only the main tab key is defined for this editor.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
