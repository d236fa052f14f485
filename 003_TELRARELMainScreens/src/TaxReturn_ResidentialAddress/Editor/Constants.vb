Namespace TaxReturn_ResidentialAddress.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Only key here; any added control key needs its own constant.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
