Namespace DAL.Silos.Location
''' <summary>
''' Column names read from usp_GetLocation rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq in the Location cache item reads ISACTIVE and LOCATIONID through these names, so
    ''' each value must equal the procedure's column name or the filter cannot find that column.
    ''' </summary>
    Public DEFAULTLEAVEALLOWANCE As String = "DEFAULTLEAVEALLOWANCE"
    Public DEFAULTSICKLEAVEALLOWANCE As String = "DEFAULTSICKLEAVEALLOWANCE"
    Public DEFAULTWORKPATTERNID As String = "DEFAULTWORKPATTERNID"
    Public ISACTIVE As String = "ISACTIVE"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public TIMEZONEID As String = "TIMEZONEID"
End Module
End Namespace
