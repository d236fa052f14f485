Namespace TaxSelfEmploymentExpense_NonUS.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only the main tab key; the expense button keys live in TaxReturn_NonUSSelfEmploymentExpense.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
