Namespace TaxReturn_NonUSEmployerPension.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only key defined here; this editor module names no grid or buttons.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
