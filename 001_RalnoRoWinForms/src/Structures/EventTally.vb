Namespace Structures
''' <summary>
''' Counts events that are still being handled (e.g. tab and filter changes), so that work can be
''' skipped while any is pending.
''' </summary>
Public Class EventTally
    Private _count As Integer
    Public Sub Increment()
        _count += 1
    End Sub
    ''' <summary>Never goes below zero.</summary>
    Public Sub Decrement()
        If _count > 0 Then _count -= 1
    End Sub
    Public ReadOnly Property HasEvents As Boolean
        Get
            Return _count > 0
        End Get
    End Property
End Class
End Namespace
