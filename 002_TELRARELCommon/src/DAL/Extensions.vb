Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices

''' <summary>
''' The data-layer helpers as the silos call them without importing the helper namespaces:
''' cacheList.Clear(), Extensions.Clear(cacheList), tbl.SafeRows(0), tbl.DistinctValues(Of T)(...),
''' a.ExactMatch(b). Every member hands on to DAL.Helpers.Extensions or Common.Helpers.GeneralHelpers.
''' The module sits in the root namespace, so every namespace of this project finds it before its
''' imports (and the helpers' own namespace still finds GeneralHelpers first). The module is Public
''' so that the screens' Imports TELRAREL.Common.Extensions binds; its members stay Friend, so the
''' screens see GeneralHelpers' extensions alone.
''' </summary>
Public Module Extensions

    <Extension>
    Friend Sub Clear(Of T)(blockingCollection As BlockingCollection(Of T))
        DAL.Helpers.Extensions.Clear(blockingCollection)
    End Sub

    <Extension>
    Friend Function SafeRows(tbl As DataTable, index As Integer) As DataRow
        Return Common.Helpers.GeneralHelpers.SafeRows(tbl, index)
    End Function

    <Extension>
    Friend Function DistinctValues(Of T)(tbl As DataTable, columnName As String) As List(Of T)
        Return Common.Helpers.GeneralHelpers.DistinctValues(Of T)(tbl, columnName)
    End Function
    <Extension>
    Friend Function DistinctValues(tbl As DataTable, columnName As String) As List(Of Integer?)
        Return Common.Helpers.GeneralHelpers.DistinctValues(tbl, columnName)
    End Function

    <Extension>
    Friend Function ExactMatch(a As Integer?, b As Integer?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Long?, b As Long?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Decimal?, b As Decimal?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Double?, b As Double?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Boolean?, b As Boolean?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Boolean, b As Boolean?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As Date?, b As Date?) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    <Extension>
    Friend Function ExactMatch(a As String, b As String) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function
    ' Not an extension: on Object it would also bind a bare ExactMatch(a, b) inside a class to Me.
    Friend Function ExactMatch(a As Object, b As Object) As Boolean
        Return Common.Helpers.GeneralHelpers.ExactMatch(a, b)
    End Function

End Module
