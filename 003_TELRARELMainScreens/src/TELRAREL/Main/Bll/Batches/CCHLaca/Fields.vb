Namespace Global.TELRAREL.Main.Bll.Batches.CCHLaca
    ''' <summary>
    ''' The values of a CCHLaca Process's Configuration; the batch reads none yet.
    ''' </summary>
    Public Class Fields
    End Class
End Namespace
