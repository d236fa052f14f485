Namespace TaxReturn_SIPP.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' The module defines just the main tab key.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
