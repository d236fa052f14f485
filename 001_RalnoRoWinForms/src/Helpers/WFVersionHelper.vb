Namespace Helpers
Public Class WFVersionHelper
    Public Shared Function GetAssemblyVersionAsString() As String
        ' Reads the version of the assembly containing this class, not the caller's or entry
        ' assembly's.
        Return GetType(WFVersionHelper).Assembly.GetName().Version.ToString
    End Function
End Class
End Namespace
