Namespace TaxReturn_NonUSPartnership.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Same text as every other editor's main tab key; the namespace gives the scope.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
