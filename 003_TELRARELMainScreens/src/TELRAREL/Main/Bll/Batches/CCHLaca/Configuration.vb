Namespace Global.TELRAREL.Main.Bll.Batches.CCHLaca
    ''' <summary>
    ''' The settings a CCHLaca Process runs with (Process.Set_Configuration).
    ''' </summary>
    Public Class Configuration
        Public Property Fields As New Fields
    End Class
End Namespace
