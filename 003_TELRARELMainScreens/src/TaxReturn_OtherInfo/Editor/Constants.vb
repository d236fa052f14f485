Namespace TaxReturn_OtherInfo.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' The value "Main" is shared by every editor's main tab constant.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
