Namespace Interfaces
''' <summary>
''' A control that sizes itself when the LayoutPanel row that holds it is resized.
''' </summary>
Public Interface IManualResize
    Sub Resized()
End Interface
End Namespace
