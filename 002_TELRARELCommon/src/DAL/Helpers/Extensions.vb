' Adds a Clear extension for BlockingCollection that empties it by taking and discarding items
' until its count reaches zero. A Nothing collection throws ArgumentNullException.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices

Namespace DAL.Helpers
Friend Module Extensions
    <Extension>
    Public Sub Clear(Of T)(blockingCollection As BlockingCollection(Of T))
        If blockingCollection Is Nothing Then
            Throw New ArgumentNullException(NameOf(blockingCollection))
        End If

        Dim item As T
        While blockingCollection.Count > 0
            blockingCollection.TryTake(item)
        End While
    End Sub
End Module
End Namespace
