Option Strict On

Namespace DAL.Silos.ProjectComplexity
''' <summary>
''' Column names; ApplyLinq reads PROJECTCOMPLEXITYID from each cached row when filtering.
''' </summary>
Public Module Fields
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
End Module
End Namespace
