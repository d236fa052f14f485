Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' The program's start.
    ''' </summary>
    Public Module Program
        <STAThread>
        Public Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
        End Sub
    End Module
End Namespace
