Namespace TaxReturn_USPartnership.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Single key; the US and non-US partnership editors each declare their own.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
