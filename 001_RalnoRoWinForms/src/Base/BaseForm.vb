Imports Telerik.WinControls.UI
Namespace Base
''' <summary>
''' Base of the framework's windows (the main form and DialogForm): a RadForm with the framework's
''' font.
''' </summary>
Public Class BaseForm : Inherits RadForm
    Public Sub New()
        Me.Font = New Font("Tahoma", 8.25F)
        Me.AutoScaleMode = AutoScaleMode.None
    End Sub
End Class
End Namespace
