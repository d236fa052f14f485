' Column-name constants for Form1099AnswerType result rows; ApplyLinq filters on
' FORM1099ANSWERTYPEID.
Namespace DAL.Silos.Form1099AnswerType
    Public Module Fields
        Public FORM1099ANSWERNAME As String = "FORM1099ANSWERNAME"
        Public FORM1099ANSWERTYPEID As String = "FORM1099ANSWERTYPEID"
        Public ISYESFORALL As String = "ISYESFORALL"
    End Module

End Namespace
