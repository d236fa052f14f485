Namespace TaxReturn_StateFilingIdentity.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Defines just the main tab key, like the other editors without a grid.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
