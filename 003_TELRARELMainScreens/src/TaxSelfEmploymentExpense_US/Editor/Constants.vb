Namespace TaxSelfEmploymentExpense_US.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only the main tab key; the expense button keys live in TaxReturn_USSelfEmploymentExpense.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
