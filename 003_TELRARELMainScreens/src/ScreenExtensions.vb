Imports System.Runtime.CompilerServices

''' <summary>
''' Lets the screens query a table's rows with a typed range variable under Option Strict On
''' ("From row As DataRow In table.Rows"): the query takes its rows from here as DataRow, not Object.
''' The module sits in the screens' root namespace, so every screen finds it without an import.
''' </summary>
Public Module ScreenExtensions

    <Extension>
    Public Function AsEnumerable(rows As DataRowCollection) As IEnumerable(Of DataRow)
        Return rows.Cast(Of DataRow)()
    End Function

End Module
