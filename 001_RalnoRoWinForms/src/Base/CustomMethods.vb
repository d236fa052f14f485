Namespace Base
''' <summary>
''' Base of a screen's CustomMethods (the screen's own actions beyond load and save).
''' </summary>
Public Class CustomMethods
    Public Sub New()
    End Sub
End Class
End Namespace
