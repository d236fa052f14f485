' Column names of the WorkPattern result rows, kept as public strings.
Namespace DAL.Silos.WorkPattern

    Public Module Fields

        Public WORKPATTERNID As String = "WORKPATTERNID"
        Public WORKPATTERNNAME As String = "WORKPATTERNNAME"

    End Module

End Namespace
