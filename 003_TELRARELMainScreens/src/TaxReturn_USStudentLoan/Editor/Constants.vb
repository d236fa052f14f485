Namespace TaxReturn_USStudentLoan.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Just the main tab key; there are no other constants in this module.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
