Namespace TaxUnemploymentBenefit.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key only; the benefit button keys live in the TaxReturn modules.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
