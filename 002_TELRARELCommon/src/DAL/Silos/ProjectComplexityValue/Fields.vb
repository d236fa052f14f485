Namespace DAL.Silos.ProjectComplexityValue
    ''' <summary>
    ''' Column names for reading result rows, such as the type filter in ApplyLinq.
    ''' </summary>
    Public Module Fields

        Public MAXVALUE As String = "MAXVALUE"

        Public MINVALUE As String = "MINVALUE"

        Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"

        Public PROJECTCOMPLEXITYTYPEID As String = "PROJECTCOMPLEXITYTYPEID"

        Public PROJECTCOMPLEXITYVALUEID As String = "PROJECTCOMPLEXITYVALUEID"

    End Module
End Namespace
