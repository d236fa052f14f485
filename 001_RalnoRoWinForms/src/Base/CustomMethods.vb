Namespace Base
''' <summary>
''' Base of a screen's CustomMethods (the screen's own actions beyond load and save).
''' </summary>
Public Class CustomMethods
    Public Sub New()
    End Sub

    ''' <summary>Called once by the screen's Configuration after the parts are created; screens add their own set-up.</summary>
    Public Overridable Sub Initialise()
    End Sub
End Class
End Namespace
