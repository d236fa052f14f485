Namespace TaxReturn_QualifiedHealthPlan.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' TAB_MAIN is the only key this module defines.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
