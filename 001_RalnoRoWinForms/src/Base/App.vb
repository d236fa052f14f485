Namespace Base
''' <summary>
''' The running application: the main program sets App.MainForm to its main window at start-up.
''' </summary>
Public Module App
    Public Property MainForm As MainFormBase
End Module
End Namespace
