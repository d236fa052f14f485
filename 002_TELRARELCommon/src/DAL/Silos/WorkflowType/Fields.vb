' Holds the WorkflowType column names that rows are read by; ApplyLinq filters on the ID and name
' columns. These are public fields, not constants, so any code can reassign them at runtime.
Namespace DAL.Silos.WorkflowType
    Public Module Fields

        Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        Public WEBBUTTONBACKCOLORHEX As String = "WEBBUTTONBACKCOLORHEX"
		Public WEBBUTTONFORECOLORHEX As String = "WEBBUTTONFORECOLORHEX"
		Public WEBHEADERBACKCOLORHEX As String = "WEBHEADERBACKCOLORHEX"
		Public WEBHEADERFORECOLORHEX As String = "WEBHEADERFORECOLORHEX"
		Public WEBLOGO As String = "WEBLOGO"
        Public WEBLOGOSMALL As String = "WEBLOGOSMALL"
        Public COMPANYNAME As String = "COMPANYNAME"
        Public WEBICON As String = "WEBICON"
        Public WEBAPPLEICON As String = "WEBAPPLEICON"

	End Module

End Namespace
