Namespace TaxReturn_USUnemploymentBenefit.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key only; the non-US benefit editor also defines grid keys.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
