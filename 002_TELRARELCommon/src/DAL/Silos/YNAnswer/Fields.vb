' Column names of the YNAnswer result rows; ApplyLinq filters on ISYES, YNANSWERID and
' ISNOTUNSURE.
Namespace DAL.Silos.YNAnswer

    Public Module Fields

        Public ISNO As String = "ISNO"
        Public ISYES As String = "ISYES"
        Public YNANSWERID As String = "YNANSWERID"
        Public YNANSWERNAME As String = "YNANSWERNAME"
        Public ISNOTUNSURE As String = "ISNOTUNSURE"
        Public ISNOTYES As String = "ISNOTYES"

    End Module

End Namespace
